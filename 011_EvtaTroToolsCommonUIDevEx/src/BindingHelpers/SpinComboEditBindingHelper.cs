/*
 * Extension helpers that bind composite spin controls: the inner LookUpEdit of a
 * SpinLookUpEditControl gets price data, and the inner ComboBoxEdit of a SpinComboEditControl gets
 * risk data. Both follow the same detach, bind, select, finish, reattach sequence as the lookup
 * helpers, and reuse LookUpEditBindingHelper for finishing and reading values.
 */
using System.Collections;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using System;
using System.Collections.Generic;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.BindingHelpers
{
    public static class SpinComboEditBindingHelper
    {
        /// <summary>
        /// Prices are keyed by Index and shown by Value. Unlike the strike setup, the format is
        /// applied here on every call.
        /// </summary>
        public static void SetupSpinLookUpEditPrice(this SpinLookUpEditControl spinLookUpEditControl, PriceData[] prices, PriceData selectedPrice, EventHandler editValueChangedEventHandler, DoubleFormat doubleFormat)
        {

            var lookUpEdit = spinLookUpEditControl.LookUpEdit;
            FormatHelper.SetLookUpEditFormat(lookUpEdit, doubleFormat);
            lookUpEdit.EditValueChanged -= editValueChangedEventHandler;
            lookUpEdit.Properties.DataSource = null;
            lookUpEdit.Properties.DataSource = prices;
            lookUpEdit.Properties.DisplayMember = "Value";
            lookUpEdit.Properties.ValueMember = "Index";
            lookUpEdit.EditValue = selectedPrice.Index;
            LookUpEditBindingHelper.FinishSetupLookUpEdit(lookUpEdit);
            lookUpEdit.EditValueChanged += editValueChangedEventHandler;
        }

        public static void SetupSpinComboEditRisk(this SpinComboEditControl spinComboEditControl, List<RiskData> risks, RiskData selectedRisk, EventHandler editValueChangedEventHandler)
        {
            var comboEdit = spinComboEditControl.ComboEdit;
            comboEdit.EditValueChanged -= editValueChangedEventHandler;
            PopulateComboEditItems(comboEdit.Properties.Items, risks);
            // EditValue is set first, then SelectedIndex from the risk's Index, which has to match
            // the risk's position in the list for both settings to select the same item.
            comboEdit.EditValue = selectedRisk.Value;
            comboEdit.SelectedIndex = selectedRisk.Index;
            LookUpEditBindingHelper.FinishSetupComboEdit(comboEdit);
            comboEdit.Properties.AutoComplete = false;
            // In Buffered mode the handler fires after a short delay instead of on each edit.
            comboEdit.Properties.EditValueChangedFiringMode = EditValueChangedFiringMode.Buffered;
            comboEdit.EditValueChanged += editValueChangedEventHandler;
        }

        public static void PopulateComboEditItems(this ComboBoxItemCollection items, ICollection data)
        {
            PopulateComboEditItems(items, data, true);
        }

        /// <summary>
        /// Null or empty data leaves the items untouched, even when clearDataFirst is true.
        /// EndUpdate sits in finally so the collection is never left in update mode if AddRange
        /// throws.
        /// </summary>
        public static void PopulateComboEditItems(this ComboBoxItemCollection items, ICollection data, bool clearDataFirst)
        {
            if (data != null && data.Count > 0)
            {
                items.BeginUpdate();
                try
                {
                    lock (((ICollection)items).SyncRoot)
                    {
                        if (clearDataFirst)
                        {
                            items.Clear();
                        }
                        items.AddRange(data);
                    }
                }
                finally
                {
                    items.EndUpdate();
                }
            }
        }

        /// <summary>
        /// Delegates to the LookUpEdit inside the control, with the same rules for null and
        /// duplicate values.
        /// </summary>
        public static TData GetEditValue<TData>(this SpinLookUpEditControl control) where TData : ILookUpEditData
        {
            return LookUpEditBindingHelper.GetEditValue<TData>(control.LookUpEdit);
        }
    }
}
