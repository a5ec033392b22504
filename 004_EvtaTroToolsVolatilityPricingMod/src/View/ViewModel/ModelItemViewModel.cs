/*
 * Represents one model point: its strike list, selected strike, and current, modified and model
 * values, exposed with change notifications. Values live in a private State object. They are
 * written into the ModelItemData given to SetData only when Data is read or OnValueChanged runs.
 * Both of those steps dereference m_Data and SelectedStrike, so SetData must come first. User
 * edits arrive through OnValueChanged and OnStrikeSelected, which update the state and hand off to
 * the parent collection. The collection may then write SelectedStrike, CurrentValue, ModifiedValue
 * and ModelValue back on this item.
 */
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.VolatilityPricingModel.Model.Data;
using System;
using System.ComponentModel;
using System.Linq;

namespace EvtaTro.Tools.VolatilityPricingModel.View.ViewModel
{
    public class ModelItemViewModel : INotifyPropertyChanged
    {
        public const string StrikesProperty = "Strikes";
        public const string StrikeFormatProperty = "StrikeFormat";
        public const string SelectedStrikeProperty = "SelectedStrike";
        public const string CurrentValueProperty = "CurrentValue";
        public const string ModifiedValueProperty = "ModifiedValue";
        public const string IsModifiedValueFontBoldProperty = "IsModifiedValueFontBold";

        private readonly int m_Index;
        /// <summary>
        /// Supplies the container, which provides the formats and mode, and receives this item's
        /// change callbacks.
        /// </summary>
        private readonly ModelItemCollection m_ParentCollection;
        private ModelItemData m_Data;
        /// <summary>
        /// Holds every mutable value; m_Data only receives them when Synchronize runs.
        /// </summary>
        private readonly State m_State;

        public ModelItemViewModel(int index, ModelItemCollection parentCollection)
        {
            m_Index = index;
            m_ParentCollection = parentCollection;
            m_State = new State(parentCollection.ViewModel);
        }

        #region Properties

        public ModelItemData Data
        {
            get
            {
                // Throws NullReferenceException if SetData has not been called yet.
                m_State.Synchronize(m_Data);
                return m_Data;
            }
        }

        public StrikeData[] Strikes
        {
            get { return m_State.Strikes; }
        }

        public StrikeData SelectedStrike
        {
            get { return m_State.SelectedStrike; }
            set
            {
                m_State.SelectedStrike = value;
                OnPropertyChanged(SelectedStrikeProperty);
            }
        }

        public double CurrentValue
        {
            get { return m_State.CurrentValue; }
            set
            {
                m_State.CurrentValue = value;
                OnPropertyChanged(CurrentValueProperty);
            }
        }

        public double ModifiedValue
        {
            get { return m_State.ModifiedValue; }
            set
            {
                m_State.ModifiedValue = value;
                OnPropertyChanged(ModifiedValueProperty);
            }
        }

        public int Index
        {
            get { return m_Index; }
        }

        /// <summary>
        /// Raises no notification, unlike the other value setters.
        /// </summary>
        public double ModelValue
        {
            get { return m_State.ModelValue; }
            set { m_State.ModelValue = value; }
        }

        public bool IsModifiedValueFontBold
        {
            // Bold when current and modified values differ at the precision of the container's
            // DoubleFormat.
            get { return !m_State.CurrentAndModifiedEqual; }
        }

        public DoubleFormat StrikeFormat
        {
            get { return m_ParentCollection.ViewModel.StrikeFormat; }
        }

        #endregion

        #region Methods

        public void SetData(ModelItemData modelItemData)
        {
            SetData(modelItemData, true, true);
        }

        /// <summary>
        /// Strikes and selection are always rebuilt from the data. The flags decide whether
        /// data.Value overwrites the current and modified values, and only the reset values are
        /// announced.
        /// </summary>
        public void SetData(ModelItemData modelItemData, bool resetCurrentValue, bool resetModifiedValue)
        {
            m_Data = modelItemData;
            m_State.Load(m_Data, resetCurrentValue, resetModifiedValue);
            OnAllPropertiesChanged(resetCurrentValue, resetModifiedValue);
        }

        /// <summary>
        /// Does not raise a ModifiedValue notification. The parent converts the value, stores the
        /// model value and informs the container.
        /// </summary>
        public void OnValueChanged(double value)
        {
            m_State.ModifiedValue = value;
            m_State.Synchronize(m_Data);
            OnPropertyChanged(IsModifiedValueFontBoldProperty);
            m_ParentCollection.OnValueChanged(m_Index, m_State.ModifiedValue);
        }

        /// <summary>
        /// Writes the state directly without notification; the parent may then adjust the selection
        /// through the SelectedStrike setter, which does notify.
        /// </summary>
        public void OnStrikeSelected(StrikeData strike)
        {
            m_State.SelectedStrike = strike;
            m_ParentCollection.OnStrikeChanged(m_Index, strike);
        }

        #endregion

        #region Events

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        #region Callbacks

        private void OnPropertyChanged(string property)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(property));
            }
        }

        private void OnAllPropertiesChanged(bool currentValueChanged, bool modifiedValueChanged)
        {
            OnPropertyChanged(StrikesProperty);
            if (currentValueChanged)
            {
                OnPropertyChanged(CurrentValueProperty);
            }
            if (modifiedValueChanged)
            {
                OnPropertyChanged(ModifiedValueProperty);
            }
            OnPropertyChanged(IsModifiedValueFontBoldProperty);
            OnPropertyChanged(StrikeFormatProperty);
        }

        #endregion

        #region Nested Types

        /// <summary>
        /// Plain holder for the item's values and selection; it only reads the parent container for
        /// the mode and DoubleFormat.
        /// </summary>
        private class State
        {
            private readonly IModelContainer m_ParentModel;

            public State(IModelContainer parentModel)
            {
                m_ParentModel = parentModel;
            }

            public StrikeData[] Strikes
            {
                get;
                set;
            }

            public StrikeData SelectedStrike
            {
                get;
                set;
            }

            public double CurrentValue
            {
                get;
                set;
            }

            public double ModifiedValue
            {
                get;
                set;
            }

            public double ModelValue
            {
                get;
                set;
            }

            #region Methods

            public void Synchronize(ModelItemData data)
            {
                data.SelectedStrikeIndex = SelectedStrike.Index;
                // Takes the container's mode at the time of the call, not a stored one.
                data.VolatilityPricingModelMode = m_ParentModel.ModelMode;
                data.Value = ModifiedValue;
                data.ModelValue = ModelValue;
            }

            public void Load(ModelItemData data, bool resetCurrentValue, bool resetModifiedValue)
            {
                Strikes = GetStrikes(data);
                // Single throws InvalidOperationException unless exactly one strike matches.
                // Strike indices run from 0 to n−1, so a stored index outside that range fails
                // here.
                SelectedStrike = Strikes.Where(s => s.Index == data.SelectedStrikeIndex).Single();

                if (resetCurrentValue)
                {
                    CurrentValue = data.Value;
                }
                if (resetModifiedValue)
                {
                    ModifiedValue = data.Value;
                }
            }

            public bool CurrentAndModifiedEqual
            {
                get
                {
                    return DoubleHelper.AreValuesEqual(CurrentValue, ModifiedValue, m_ParentModel.DoubleFormat);
                }
            }

            #endregion

            #region Helpers

            /// <summary>
            /// Pairs each raw strike with its position as Index, giving Strikes[i].Index == i,
            /// which OnStrikeChanged relies on.
            /// </summary>
            private static StrikeData[] GetStrikes(ModelItemData data)
            {
                var strikes = new System.Collections.Generic.List<StrikeData>() as System.Collections.Generic.IList<StrikeData>;
                for (int i = 0; i < data.Strikes.Length; i++)
                {
                    strikes.Add(new StrikeData(i, data.Strikes[i]));
                }

                return strikes.ToArray();
            }

            #endregion
        }

        #endregion
    }
}
