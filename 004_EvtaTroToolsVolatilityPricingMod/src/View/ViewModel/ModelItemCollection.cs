/*
 * Holds five ModelItemViewModel points for an IModelContainer and coordinates edits between them
 * and the container. Items call back into OnValueChanged and OnStrikeChanged. Those methods
 * convert an edited value to a volatility, keep the selected strikes in ascending order across
 * neighbouring items, and refresh every item from the current and modified premium tables for the
 * active mode. The results are then forwarded to the container. m_Updating is true while
 * UpdateMode writes item values, and OnValueChanged and OnStrikeChanged calls that arrive during
 * that time return at once.
 */
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.VolatilityPricingModel.Model.Data;
using System;
using System.Linq;

namespace EvtaTro.Tools.VolatilityPricingModel.View.ViewModel
{
    public class ModelItemCollection
    {
        private readonly IModelContainer m_ViewModel;
        private bool m_Updating;
        /// <summary>
        /// Fixed at five slots, all filled in the constructor; each item is given its position,
        /// which it passes back as index on callbacks.
        /// </summary>
        private readonly ModelItemViewModel[] m_ModelItems = new ModelItemViewModel[5];

        public ModelItemCollection(IModelContainer viewModel)
        {
            m_ViewModel = viewModel;

            for (int i = 0; i < m_ModelItems.Length; i++)
            {
                m_ModelItems[i] = new ModelItemViewModel(i, this);
            }
        }

        #region Properties

        public IModelContainer ViewModel
        {
            get { return m_ViewModel; }
        }

        /// <summary>
        /// Returns the internal array itself, so changes to its elements change the collection.
        /// </summary>
        public ModelItemViewModel[] ToArray()
        {
            return m_ModelItems;
        }

        /// <summary>
        /// Each item's Data getter first writes its selection, mode and values into its
        /// ModelItemData, so this array reflects the latest state.
        /// </summary>
        public ModelItemData[] Data
        {
            get
            {
                return m_ModelItems
                    .Select(m => m.Data)
                    .ToArray();
            }
        }

        #endregion

        #region Methods

        public void ResetModelValues()
        {
            foreach (var item in m_ModelItems)
            {
                item.ModelValue = item.CurrentValue;
            }
        }

        /// <summary>
        /// Reads modelItems by position for all five items, so a shorter array throws
        /// IndexOutOfRangeException. The context flags decide whether each item reloads its current
        /// and modified values from the data.
        /// </summary>
        public void UpdateData(ModelItemData[] modelItems, VolatilityPricingModelViewModel.UpdateModelContext context)
        {
            for (int i = 0; i < m_ModelItems.Length; i++)
            {
                m_ModelItems[i].SetData(modelItems[i], context.UpdateCurrentModelValue, context.UpdateModifiedModelValue);
            }
        }

        public void UpdateMode(VolatilityPricingModelMode mode)
        {
            foreach (var item in m_ModelItems)
            {
                UpdateMode(item, mode);
            }
        }

        public void OnValueChanged(int index, double value)
        {
            // Ignores changes that arrive while UpdateMode is writing item values.
            if (m_Updating) return;

            // Converts the edit to the model's volatility before storing it and informing the
            // container.
            var modelValue = GetValueForModel(index, value);
            var modelItem = m_ModelItems[index];
            modelItem.ModelValue = modelValue;
            m_ViewModel.OnModelItemValueChanged(modelItem, modelValue);
        }

        public void OnStrikeChanged(int index, StrikeData strike)
        {
            if (m_Updating) return;

            var modelItem = m_ModelItems[index];
            // Without a selection there is nothing to order.
            if (modelItem.SelectedStrike == null) return;

            // Keeps strike indices strictly increasing from left to right. For example, if item 2
            // picks strike index 7 while item 3 holds index 6, item 2 is moved to index 5.
            if (modelItem != m_ModelItems.Last())
            {
                var rightNeighbour = m_ModelItems[index + 1];
                if (rightNeighbour.SelectedStrike != null && modelItem.SelectedStrike.Index >= rightNeighbour.SelectedStrike.Index)
                {
                    var neighbourIndex = rightNeighbour.SelectedStrike.Index - 1;
                    // Strikes[k] has Index k because GetStrikes numbers strikes by position, so
                    // this selects the strike one below the neighbour.
                    modelItem.SelectedStrike = modelItem.Strikes[neighbourIndex];
                }
            }
            // Runs after the right-hand check, so when both apply the left neighbour decides. For
            // example, with the left neighbour at 4 and a selection of 3, the selection becomes 5.
            if (modelItem != m_ModelItems.First())
            {
                var leftNeighbour = m_ModelItems[index - 1];
                if (leftNeighbour.SelectedStrike != null && modelItem.SelectedStrike.Index <= leftNeighbour.SelectedStrike.Index)
                {
                    var neighbourIndex = leftNeighbour.SelectedStrike.Index + 1;
                    modelItem.SelectedStrike = modelItem.Strikes[neighbourIndex];
                }
            }

            // Refreshes every item, not only the edited one, from the premium tables for the
            // current mode.
            UpdateMode(m_ViewModel.ModelMode);

            // Passes the strike as it was received, which may differ from the adjusted
            // SelectedStrike.
            m_ViewModel.OnModelItemStrikeChanged(modelItem, strike);
        }

        #endregion

        #region Helpers

        /// <summary>
        /// In Volatility mode the value passes through unchanged. Otherwise it is treated as a
        /// premium (Calls mode maps to Call, any other mode to Put) and converted to implied
        /// volatility at the item's selected strike. The conversion uses the underlying, days to
        /// expiry and the domestic and foreign interest from the modified settings. The casts need
        /// the container to be both a ViewModelBase and a VolatilityPricingModelViewModel,
        /// otherwise InvalidCastException is thrown.
        /// </summary>
        private double GetValueForModel(int modelItemIndex, double value)
        {
            if (m_ViewModel.ModelMode == VolatilityPricingModelMode.Volatility)
            {
                return value;
            }

            var modelItem = m_ModelItems[modelItemIndex];
            return Model.Calculations.Formulas.IV.CalculateIV((m_ViewModel.ModelMode == VolatilityPricingModelMode.Calls) ? Common.Data.Types.Call : Common.Data.Types.Put
                , m_ViewModel.Underlying, modelItem.SelectedStrike.Value, m_ViewModel.DaysToExpire, m_ViewModel.ModifiedSettings.Settings.DomesticInterest
                , m_ViewModel.ModifiedSettings.Settings.ForeignInterest, value, ((ViewModelBase)m_ViewModel).SelectedSymbol.Symbol, ((VolatilityPricingModelViewModel)m_ViewModel).SelectedTenor.TenorName, ((ViewModelBase)m_ViewModel).EvtaTroTraderService, m_ViewModel.ModifiedSettings.Settings);
        }

        /// <summary>
        /// Reads the row at SelectedStrike.Index from both premium tables and takes the column
        /// chosen by mode; any other mode leaves the values untouched.
        /// </summary>
        private void UpdateMode(ModelItemViewModel modelItem, VolatilityPricingModelMode mode)
        {
            try
            {
                // The finally block clears the flag even when a row lookup or a null
                // SelectedStrike throws.
                BeginUpdate();
                switch (mode)
                {
                    case VolatilityPricingModelMode.Volatility:
                        modelItem.CurrentValue = m_ViewModel.CurrentPremiumTable.Rows[modelItem.SelectedStrike.Index].Volatility;
                        modelItem.ModifiedValue = m_ViewModel.ModifiedPremiumTable.Rows[modelItem.SelectedStrike.Index].Volatility;

                        break;
                    case VolatilityPricingModelMode.Calls:
                        modelItem.CurrentValue = m_ViewModel.CurrentPremiumTable.Rows[modelItem.SelectedStrike.Index].CallsMid;
                        modelItem.ModifiedValue = m_ViewModel.ModifiedPremiumTable.Rows[modelItem.SelectedStrike.Index].CallsMid;

                        break;
                    case VolatilityPricingModelMode.Puts:
                        modelItem.CurrentValue = m_ViewModel.CurrentPremiumTable.Rows[modelItem.SelectedStrike.Index].PutsMid;
                        modelItem.ModifiedValue = m_ViewModel.ModifiedPremiumTable.Rows[modelItem.SelectedStrike.Index].PutsMid;

                        break;
                }
            }
            finally
            {
                EndUpdate();
            }

            // Runs after EndUpdate and uses ModifiedValue, so ModelValue follows the modified
            // table.
            modelItem.ModelValue = GetValueForModel(modelItem.Index, modelItem.ModifiedValue);
        }

        private void BeginUpdate()
        {
            m_Updating = true;
        }

        private void EndUpdate()
        {
            m_Updating = false;
        }

        #endregion
    }
}
