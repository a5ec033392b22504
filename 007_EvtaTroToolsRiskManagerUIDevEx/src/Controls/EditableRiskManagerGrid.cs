/*
 * Turns the read-only positions grid into one whose cells are edited under the rules of an
 * IEditableTableViewModel. Editing stays off until that model reports IsEditable, and its
 * PropertyChanged events are brought onto the UI thread before the grid reacts. When an editor is
 * about to open, the model decides whether that cell may be edited, which editor settings apply,
 * and whether focus should move to another column. Each finished edit goes to the matching model
 * method together with the data-row index from ActualFocusedRowIndex. Spin-edit changes are
 * deferred with BeginInvoke. The ViewModel must be set before any editor opens or value changes,
 * because every handler reads m_ViewModel.
 */
using System;
using System.ComponentModel;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.View.Data;
using EvtaTro.Tools.RiskManager.View.ViewModel;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
	public class EditableRiskManagerGrid : RiskManagerGrid
	{
	    /// <summary>
	    /// Set only through the ViewModel setter; every editing handler dereferences it, so it must
	    /// be assigned before the user can edit.
	    /// </summary>
	    private IEditableTableViewModel m_ViewModel;

	    public EditableRiskManagerGrid()
	    {
            // Stays off until the model raises "IsEditable", which OnViewModelPropertyChanged
            // copies into this flag.
            GridView.OptionsBehavior.Editable = false;
            // Pushes the buffered EditValueChanged delay to the largest int, so a timer
            // practically never raises the event mid-typing.
            RepositoryItem.EditValueChangedFiringDelay = int.MaxValue;
            SubscribeToEvents();
        }

	    /// <summary>
	    /// Order matters: the field is stored first because SetColumnsEditable reads it; setting
	    /// null throws there, before PropertyChanged is subscribed.
	    /// </summary>
	    public IEditableTableViewModel ViewModel
	    {
            set
            {
                m_ViewModel = value;

                SetColumnsEditable();
                SetupSearchModeForLookupEdit();

                m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;
            }
	    }

	    protected override void BindToDataSource()
	    {
	        // The helper is disposed right after the base rebinding, so its effect on GridView
	        // spans exactly that call.
	        using (new EditableGridUpdateHelper(GridView))
	            base.BindToDataSource();
	    }

	    protected override void SetupCustomColumnEditors()
	    {
	        base.SetupCustomColumnEditors();
            // Strike and tenor handlers are attached here rather than in the constructor, each
            // time the column editors are set up.
            SetupStrikeColumnEditor();
            SetupTenorColumnEditors();
	    }

	    private void SetupStrikeColumnEditor()
	    {
            SubscribeToEditValueChanged(PositionsTableColumns.Strike, StrikeChangedEventHandler);
	    }

	    private void SetupTenorColumnEditors()
	    {
	        SubscribeToEditValueChanged(TenorLookUpEditRepositoryItem, TenorChanged);
	        SubscribeToEditValueChanged(TenorDateEditRepositoryItem, TenorChanged);
	    }

        private void SetColumnsEditable()
        {
            foreach (GridColumn gridColumn in GridView.Columns)
            {
                // Each column's Tag must box a PositionsTableColumns value; a null or other Tag
                // throws while unboxing.
                bool editable = m_ViewModel.CanEditColumn((PositionsTableColumns)gridColumn.Tag);
                gridColumn.OptionsColumn.AllowEdit = editable;
            }
        }

	    private void SetupSearchModeForLookupEdit()
	    {
	        foreach (GridColumn gridColumn in GridView.Columns)
	        {
	            var lookupEdit = gridColumn.ColumnEdit as RepositoryItemLookUpEdit;
	            if (lookupEdit != null)
	            {
	                // Typed text is searched only while the dropdown list is open.
	                lookupEdit.SearchMode = SearchMode.OnlyInPopup;
	            }
	        }
	    }

	    private void SubscribeToEvents()
	    {
            GridView.ShowingEditor += GridView_ShowingEditor;
            GridView.InvalidValueException += GridView_InvalidValueException;
            // The five handlers below are attached from the constructor; a column that GetColumn
            // cannot find is skipped silently.
            GridView.CustomRowCellEditForEditing += GridView_CustomRowCellEditForEditing;

            // symbol, buy/sell, type, quantity and filled price columns
            SubscribeToEditValueChanged(PositionsTableColumns.Symbol, SymbolChanged);
            SubscribeToEditValueChanged(PositionsTableColumns.BuyOrSell, BuySellChanged);
            SubscribeToEditValueChanged(PositionsTableColumns.Type, TypeChanged);
            SubscribeToEditValueChanged(PositionsTableColumns.Quantity, QuantityChangedEventHandler);
            SubscribeToEditValueChanged(PositionsTableColumns.FilledPrice, FilledChangedEventHandler);
        }

        // When the user begins editing a cell in the tenor (PositionsTableColumns.Tenor)
	    // column, choose the repository item to display in the editor according
	    // to the value in the cell.
	    private void GridView_CustomRowCellEditForEditing(object sender, CustomRowCellEditEventArgs e)
	    {
	        // Every column edited in the grid passes through here, so each Tag must be a
	        // PositionsTableColumns.
	        if ((PositionsTableColumns)e.Column.Tag != PositionsTableColumns.Tenor)
	            return;

	        // Any mode other than the two cases leaves e.RepositoryItem unchanged, so the column's
	        // own editor is used.
	        switch (m_ViewModel.TenorEditMode(GridView.ActualFocusedRowIndex))
	        {
	            case LookUpDateEditMode.LookUpEdit:
	                e.RepositoryItem = TenorLookUpEditRepositoryItem;
	                break;
	            case LookUpDateEditMode.DateEdit:
	                e.RepositoryItem = TenorDateEditRepositoryItem;
	                break;  
	        }
	    }

	    private void GridView_InvalidValueException(object sender, InvalidValueExceptionEventArgs e)
	    {
	        // An invalid value shows the grid's error prompt.
	        e.ExceptionMode = ExceptionMode.DisplayError;
	    }

	    private void GridView_ShowingEditor(object sender, CancelEventArgs e)
	    {
	        var rowObject = (PositionsTableRow)GridView.GetFocusedRow();
	        var column = (PositionsTableColumns)GridView.FocusedColumn.Tag;
	        EditorProperties properties;
	        PositionsTableColumns? columnToSwitchTo;
            // allowEdit indicates whether to allow editing for the column currently in focus
            bool allowEdit = m_ViewModel.CanEditRowCell(rowObject, column, out properties, out columnToSwitchTo);
	        RepositoryItem editor = GridView.FocusedColumn.ColumnEdit;

	        if (allowEdit)
	        {
	            ApplyEditorProperties(editor, properties);
	        }
	        else
	        {
	            e.Cancel = true;
	            if (columnToSwitchTo != null)
	                GridView.FocusedColumn = GetColumn(columnToSwitchTo.Value);  
	        }

            // show/hide the editor buttons according to the allowEdit value
            if (editor is RepositoryItemButtonEdit)
	        {
	            var repItem = (RepositoryItemButtonEdit)editor;
	            if (repItem?.Buttons != null)
	            {
	                foreach (EditorButton button in repItem.Buttons)
	                    button.Visible = allowEdit;
	            }
	        }
	    }

	    /// <summary>
	    /// Editor-specific settings are applied before the default value, so a default written into
	    /// an empty cell passes through the configured lookup or spin editor.
	    /// </summary>
	    private void ApplyEditorProperties(RepositoryItem editor, EditorProperties properties)
	    {
            if (properties == null)
                return;

            if (editor is RepositoryItemLookUpEdit)
                ApplyLookUpEditorProperties(editor, properties);

	        if (editor is RepositoryItemSpinEdit)
	            ApplySpinEditorProperties(editor, properties);

            ApplyDefaultValue(properties);
	    }

	    /// <summary>
	    /// Does nothing unless the editor is a spin edit and the settings are SpinEditorProperties;
	    /// DoubleFormat.NoFormat keeps the editor's current format.
	    /// </summary>
	    private static void ApplySpinEditorProperties(RepositoryItem editor,
	        EditorProperties properties)
	    {
           var spinEdit = editor as RepositoryItemSpinEdit;
	        var spinEditorProperties = properties as SpinEditorProperties;
            if (spinEdit == null || spinEditorProperties == null)
                return;

            spinEdit.Increment = spinEditorProperties.Increment;
            spinEdit.MinValue = spinEditorProperties.Minimum;
            spinEdit.MaxValue = spinEditorProperties.Maximum;

            if (spinEditorProperties.Format != DoubleFormat.NoFormat)
                FormatHelper.SetSpinEditFormat(spinEdit, spinEditorProperties.Format);

	        // In buffered mode, EditValueChanged is held back rather than raised on each spin
	        // step.
	        spinEdit.EditValueChangedFiringMode = EditValueChangedFiringMode.Buffered;
	    }

        private void ApplyLookUpEditorProperties(RepositoryItem editor, EditorProperties properties)
        {
            var lookUpEditorProperties = properties as LookUpEditorProperties;
            SetupLookUpColumnEdit(GridView.FocusedColumn, lookUpEditorProperties.DataSource,
                lookUpEditorProperties.DisplayMember, lookUpEditorProperties.ValueMember);
        }

        private void ApplyDefaultValue(EditorProperties properties)
        {
            if (properties == null)
                return;

            // A default is written only into an empty (null) cell, so a value already in the cell
            // is never overwritten.
            if (GridView.FocusedValue == null)
                GridView.SetFocusedRowCellValue(GridView.FocusedColumn, properties.DefaultValue);
        }

	    private void SubscribeToEditValueChanged(PositionsTableColumns column, EventHandler handler)
	    {
            // The handler is attached to the repository item assigned to the column at this
            // moment; an item assigned to the column later does not get it.
            GridColumn gridColumn = GetColumn(column);

            if (gridColumn != null)
                SubscribeToEditValueChanged(gridColumn.ColumnEdit, handler);
        }

	    private void SubscribeToEditValueChanged(RepositoryItem edit, EventHandler handler)
	    {
	        if (edit != null)
	            edit.EditValueChanged += handler;
	    }

	    private void FilledChangedEventHandler(object sender, EventArgs e)
        {
            // Dispatch the EditValueChanged event in order to get use the updated 
            // EditValue when this handler is executed.
            BeginInvoke(new RepositiorySpinEditChangedDelegate(FilledChanged), new object[] { sender, e, GridView.ActualFocusedRowIndex });
        }

        private void FilledChanged(object sender, EventArgs e, int rowIndex)
        {
            var spinEdit = (SpinEdit)sender;
            // Reads Value, a decimal, and converts it to double before passing it to the model.
            m_ViewModel.OnFilledPriceChanged(rowIndex, Convert.ToDouble(spinEdit.Value));
        }

	    private void StrikeChangedEventHandler(object sender, EventArgs e)
	    {
           // Dispatch the EditValueChanged event in order to get use the updated 
	       // EditValue when this handler is executed.
	       BeginInvoke(new RepositiorySpinEditChangedDelegate(StrikeChanged), new object[] { sender, e, GridView.ActualFocusedRowIndex });
	    }

	    private void StrikeChanged(object sender, EventArgs e, int rowIndex)
	    {
            var spinEdit = (SpinEdit)sender;
            m_ViewModel.OnStrikeChanged(rowIndex, Convert.ToDouble(spinEdit.EditValue));
	    }

        private void QuantityChangedEventHandler(object sender, EventArgs e)
	    {
            // Dispatch the EditValueChanged event in order to get use the updated 
            // EditValue when this handler is executed.
            BeginInvoke(new RepositiorySpinEditChangedDelegate(QuantityChanged), new object[] { sender, e, GridView.ActualFocusedRowIndex });
	    }

        /// <summary>
        /// The signature matches the three deferred spin handlers, which need the row index
        /// captured before the BeginInvoke.
        /// </summary>
        private delegate void RepositiorySpinEditChangedDelegate(object sender, EventArgs e, int rowIndex);

	    private void QuantityChanged(object sender, EventArgs e, int rowIndex)
	    {
            var spinEdit = (SpinEdit)sender;
            // Convert.ToInt32 rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4; a null
            // EditValue becomes 0.
            m_ViewModel.OnQuantityChanged(rowIndex, Convert.ToInt32(spinEdit.EditValue));
        }

        private void TenorChanged(object sender, EventArgs e)
        {
            // Which editor sent the event depends on the repository item picked in
            // GridView_CustomRowCellEditForEditing for that row.
            if (sender is LookUpEdit)
            {
                var editValue = ((LookUpEdit) sender).GetEditValue<TenorData>();
                // A lookup cleared to no TenorData is ignored rather than sent to the model.
                if (editValue == null)
                    return;

                m_ViewModel.OnTenorChanged(GridView.ActualFocusedRowIndex, editValue);
            }
            else if (sender is DevExpress.XtraEditors.DateEdit)
            {
                // An empty date editor yields DateTime.MinValue from Convert.ToDateTime, and that
                // value is still passed on.
                var editValue = Convert.ToDateTime(((DevExpress.XtraEditors.DateEdit)sender).EditValue);
                m_ViewModel.OnTenorChanged(GridView.ActualFocusedRowIndex, editValue);
            }
        }

	    private void TypeChanged(object sender, EventArgs e)
	    {
            var editor = (LookUpEdit)sender;
            // Unboxing a null EditValue throws, so this handler assumes the lookup always holds a
            // Types value.
            m_ViewModel.OnTypeChanged(GridView.ActualFocusedRowIndex, (Types)editor.EditValue);
	    }

        private void BuySellChanged(object sender, EventArgs e)
        {
            var editor = (LookUpEdit)sender;
            m_ViewModel.OnBuySellChanged(GridView.ActualFocusedRowIndex, (BuySell) editor.EditValue);
        }

        private void SymbolChanged(object sender, EventArgs e)
	    {
            var editValue = ((LookUpEdit)sender).GetEditValue<SymbolData>();
            if (editValue == null)
                return;

            m_ViewModel.OnSymbolChanged(GridView.ActualFocusedRowIndex, editValue);
	    }

	    private delegate void OnPropertyChangedDelegate(string propertyName);

	    private void m_ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
	    {
            if (InvokeRequired)
            {
                // Invoke blocks the raising thread until the UI thread has handled the change, and
                // only the property name crosses over.
                Invoke(new OnPropertyChangedDelegate(OnViewModelPropertyChanged), e.PropertyName);
                return;
            }

            OnViewModelPropertyChanged(e.PropertyName);
	    }

	    private void OnViewModelPropertyChanged(string propertyName)
	    {
	        // Only changes to IsEditable are acted on; every other property name is ignored.
	        if (propertyName != "IsEditable")
	            return;

            GridView.OptionsBehavior.Editable = m_ViewModel.IsEditable;
	        if (!m_ViewModel.IsEditable)
	        {
	            // Leaving edit mode restores the default column editors, and entering it sets up
	            // the default tenors instead.
	            SetupDefaultColumnEditors();
	        }
	        else
	        {
	            SetupDefaultTenors();
	        }
        }
	}
}
