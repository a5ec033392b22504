/*
 * Binds DevExpress lookup and combo editors to arrays of item objects and reads the chosen item
 * back. Each setup method detaches the caller's EditValueChanged handler, binds the data source
 * and value/display members, sets the selected value, calls FinishSetupLookUpEdit, then reattaches
 * the handler, so the programmatic selection raises no change event. FinishSetupLookUpEdit hides
 * header and footer, adds one display column, caps the visible rows at eight and sizes the popup
 * from the control. GetEditValue reverses the binding by finding the data item whose Value equals
 * the current EditValue.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.BindingHelpers
{
    public static class LookUpEditBindingHelper
    {
        /// <summary>
        /// Upper bound on visible drop-down rows: a list of 20 items shows 8 rows with scrolling,
        /// while a list of 3 shows 3.
        /// </summary>
        private const int LOOK_UP_EDIT_ROWS_COUNT = 8;

        /// <summary>
        /// Sets the selection without notifying the handler; the finally block reattaches the
        /// handler even if the assignment throws. A null handler just skips both steps.
        /// </summary>
        public static void ChangeEditValue<T>(this LookUpEdit edit, LookUpEditItem<T> newValue, EventHandler editValueChangedHandler)
        {
            try
            {
                if (editValueChangedHandler != null)
                {
                    edit.EditValueChanged -= editValueChangedHandler;
                }
                edit.EditValue = newValue.Value;
            }
            finally
            {
                if (editValueChangedHandler != null)
                {
                    edit.EditValueChanged += editValueChangedHandler;
                }
            }
        }

        public static void SetupLookUpEdit<T>(this LookUpEdit edit, LookUpEditItem<T>[] dataSource, LookUpEditItem<T> selected, EventHandler editValueChangedHandler)
        {
            //This step is to avoid unnecessary event calling
            if (editValueChangedHandler != null)
            {
                edit.EditValueChanged -= editValueChangedHandler;
            }
            // Order matters: the data source and members are set before EditValue so the value is
            // resolved against the new list, and FinishSetupLookUpEdit runs last because it reads
            // DisplayMember and the data source count.
            edit.Properties.DataSource = null;
            edit.Properties.DataSource = dataSource;
            edit.Properties.ValueMember = "Value";
            edit.Properties.DisplayMember = "DisplayText";
            // selected must not be null; its Value is the key matched against the "Value" member
            // of the items.
            edit.EditValue = selected.Value;
            FinishSetupLookUpEdit(edit);
            if (editValueChangedHandler != null)
            {
                edit.EditValueChanged += editValueChangedHandler;
            }
        }

        /// <summary>
        /// Same sequence as SetupLookUpEdit for symbol data, but the data source is assigned
        /// without first being cleared.
        /// </summary>
        public static void SetupSymbols(this LookUpEdit edit, SymbolData[] dataSource, SymbolData selectedSymbol, EventHandler editValueChangedHandler)
        {
            edit.EditValueChanged -= editValueChangedHandler;
            edit.Properties.DataSource = dataSource;
            edit.Properties.ValueMember = "Value";
            edit.Properties.DisplayMember = "DisplayText";
            edit.EditValue = selectedSymbol.Value;
            FinishSetupLookUpEdit(edit);
            edit.EditValueChanged += editValueChangedHandler;
        }

        /// <summary>
        /// Not an extension method; the binding work is shared with the date-edit variant through
        /// SetPropertiesForLookUpEdit.
        /// </summary>
        public static void SetupTenorsLookUpEdit(LookUpEdit edit, TenorData[] dataSource, TenorData selectedTenor, EventHandler editValueChangedEventHandler)
        {
            edit.EditValueChanged -= editValueChangedEventHandler;
            SetPropertiesForLookUpEdit(edit, dataSource, selectedTenor);
            edit.EditValueChanged += editValueChangedEventHandler;
        }

        public static void SetupTenorsLookUpDateEdit(LookUpDateEditControl edit, TenorData[] dataSource, TenorData selectedTenor, EventHandler<LookUpDateEventArgs> editValueChangedEventHandler)
        {
            SetupTenorsLookUpDateEdit(edit, dataSource, selectedTenor, null, editValueChangedEventHandler);
        }

        /// <summary>
        /// Sets the tenor both in the inner LookUpEdit and in the inner DateEdit, so both parts
        /// show the same selection. A null editMode keeps the control's current mode. The handler
        /// here is the composite control's own event.
        /// </summary>
        public static void SetupTenorsLookUpDateEdit(LookUpDateEditControl edit, TenorData[] dataSource, TenorData selectedTenor, LookUpDateEditMode? editMode, EventHandler<LookUpDateEventArgs> editValueChangedEventHandler)
        {
            edit.EditValueChanged -= editValueChangedEventHandler;
            SetPropertiesForLookUpEdit(edit.LookUpEdit, dataSource, selectedTenor);
            edit.DateEdit.EditValue = selectedTenor.Value;
            if (editMode.HasValue)
            {
                edit.EditMode = editMode.Value;
            }
            edit.EditValueChanged += editValueChangedEventHandler;
        }

        /// <summary>
        /// Shared binding for both tenor setups; handler detaching is left to the callers.
        /// </summary>
        private static void SetPropertiesForLookUpEdit(LookUpEdit edit, TenorData[] dataSource, TenorData selectedTenor)
        {
            edit.Properties.DataSource = null;
            edit.Properties.DataSource = dataSource;
            edit.Properties.ValueMember = "Value";
            edit.Properties.DisplayMember = "DisplayText";
            edit.EditValue = selectedTenor.Value;
            FinishSetupLookUpEdit(edit);
        }


        public static void SetupStrikesLookUpEdit(LookUpEdit edit, StrikeData[] dataSource, StrikeData selectedStrike, EventHandler editValueChangedEventHandler)
        {
            SetupStrikesLookUpEdit(edit, dataSource, selectedStrike, editValueChangedEventHandler, DoubleFormat.Default);
        }

        /// <summary>
        /// Strikes are keyed by Index and shown by Value, so EditValue holds the strike's position,
        /// not its price. The format is applied only when it differs from DoubleFormat.Default;
        /// otherwise the editor keeps its current format.
        /// </summary>
        public static void SetupStrikesLookUpEdit(LookUpEdit edit, StrikeData[] dataSource, StrikeData selectedStrike, EventHandler editValueChangedEventHandler, DoubleFormat format)
        {
            edit.EditValueChanged -= editValueChangedEventHandler;
            if (format != DoubleFormat.Default)
            {
                FormatHelper.SetLookUpEditFormat(edit, format);
            }
            edit.Properties.DataSource = null;
            edit.Properties.DataSource = dataSource;
            edit.Properties.DisplayMember = "Value";
            edit.Properties.ValueMember = "Index";
            edit.EditValue = selectedStrike.Index;
            FinishSetupLookUpEdit(edit);
            edit.EditValueChanged += editValueChangedEventHandler;
        }

        /// <summary>
        /// Returns default(TData) when nothing is selected. Otherwise the data source must be a
        /// TData[]; each item's Value is boxed and compared with EditValue by Equals, so a boxed
        /// int 3 matches 3 but not 3L. SingleOrDefault returns default when no item matches and
        /// throws when two items share the value.
        /// </summary>
        public static TData GetEditValue<TData>(this LookUpEdit edit) where TData : ILookUpEditData
        {
            if (edit.EditValue == null)
            {
                return default(TData);
            }
            return ((TData[])edit.Properties.DataSource).Where(data => ((object)data.Value).Equals(edit.EditValue)).SingleOrDefault();
        }

        /// <summary>
        /// List box variant: the DataSource must be a List&lt;TData&gt;. It returns the first item
        /// whose Value equals SelectedValue, or default when nothing is selected or nothing
        /// matches.
        /// </summary>
        public static TData GetEditValue<TData>(ListBoxControl edit)where TData : ILookUpEditData
        {
            TData result = default(TData);
            if (edit.SelectedValue != null)
            {
                foreach (TData item in (List<TData>)edit.DataSource)
                {
                    if (((object)item.Value).Equals(edit.SelectedValue))
                    {
                        result = item;
                        break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Works on the properties object alone. An empty NullText makes a null EditValue show as a
        /// blank box.
        /// </summary>
        public static void FinishSetupLookUpEdit(RepositoryItemLookUpEdit edit)
        {
            edit.ShowHeader = false;
            edit.ShowFooter = false;
            // The column is added before the row count is set, and the column step needs
            // DisplayMember to be set already.
            SetupDropDownColumns(edit);
            SetupDropDownRows(edit);
            edit.NullText = string.Empty;
        }

        /// <summary>
        /// Also sizes the popup from the control's current width and height, so the result depends
        /// on the control already having its final size.
        /// </summary>
        public static void FinishSetupLookUpEdit(LookUpEdit edit)
        {
            FinishSetupLookUpEdit(edit.Properties);
            AdjustPopupFormMinSize(edit.Properties, edit.Width, edit.Height);
        }

        public static void FinishSetupComboEdit(RepositoryItemComboBox edit)
        {
            edit.NullText = string.Empty;
        }

        public static void FinishSetupComboEdit(ComboBoxEdit edit)
        {
            FinishSetupComboEdit(edit.Properties);
            AdjustPopupFormMinSize(edit.Properties, edit.Width, edit.Height);
        }

        /// <summary>
        /// The popup is 20 pixels narrower than the editor: a 150 by 20 control gives a minimum
        /// popup of 130 by 20.
        /// </summary>
        public static void AdjustPopupFormMinSize(RepositoryItemPopupBase edit, int width, int height)
        {
            edit.PopupFormMinSize = new System.Drawing.Size(width - 20, height);
        }
        
        /// <summary>
        /// Adds a single near-aligned column only when no columns exist and a DisplayMember is set,
        /// so repeated setup adds no duplicates and keeps columns defined elsewhere.
        /// </summary>
        private static void SetupDropDownColumns(RepositoryItemLookUpEdit edit)
        {
            if (edit.Columns.Count > 0)
            {
                return;
            }

            if (string.IsNullOrEmpty(edit.DisplayMember))
            {
                return;
            }

            var columnInfo = new LookUpColumnInfo(edit.DisplayMember);
            columnInfo.Alignment = HorzAlignment.Near;
            edit.Columns.Add(columnInfo);
        }

        /// <summary>
        /// The data source must implement IList, which arrays do. A null source leaves DropDownRows
        /// unchanged, and an empty list sets it to 0.
        /// </summary>
        private static void SetupDropDownRows(RepositoryItemLookUpEdit edit)
        {
            if (edit.DataSource == null)
            {
                return;
            }

            int count = ((IList)edit.DataSource).Count;
            if (count > LOOK_UP_EDIT_ROWS_COUNT)
            {
                count = LOOK_UP_EDIT_ROWS_COUNT;
            }
            edit.DropDownRows = count;
        }
    }
}
