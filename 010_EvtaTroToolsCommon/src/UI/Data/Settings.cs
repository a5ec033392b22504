/*
 * Mutable holder of the ten pricing inputs that settings panels show and edit. Each property
 * setter raises PropertyChanged with its name constant unless an update is in progress.
 * BeginUpdate and EndUpdate switch that suppression on and off. The SettingsInput indexer maps an
 * input to its property, so callers can read and write by input without a switch of their own.
 * CopyTo pushes every value into another instance through its setters, which is how
 * SettingsViewModel fills its working and original copies.
 */
using System;
using System.ComponentModel;
using EvtaTro.Tools.Common.UI.Controls.Settings;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class Settings : INotifyPropertyChanged
    {
        public const string CruxProperty = "Crux";
        public const string DomesticInterestProperty = "DomesticInterest";
        /// <summary>
        /// The constant's name reads ForeingInterestProperty, while its value, "ForeignInterest",
        /// matches the property it reports.
        /// </summary>
        public const string ForeingInterestProperty = "ForeignInterest";
        public const string AtTheMoneyProperty = "AtTheMoney";
        public const string StrikeIncrementProperty = "StrikeIncrement";
        public const string SpreadProperty = "Spread";
        public const string SlopeUpperProperty = "SlopeUpper";
        public const string SlopeLowerProperty = "SlopeLower";
        public const string CurveUpperProperty = "CurveUpper";
        public const string CurveLowerProperty = "CurveLower";

        /// <summary>
        /// Every value starts at 0. Because this is one shared instance with public setters, any
        /// change made through it is seen by all code that uses Empty.
        /// </summary>
        public static readonly Settings Empty = new Settings();

        private double m_Crux;
        private double m_DomesticInterest;
        private double m_ForeignInterest;
        private double m_AtTheMoney;
        private double m_StrikeIncrement;
        private double m_Spread;
        private double m_SlopeUpper;
        private double m_SlopeLower;
        private double m_CurveUpper;
        private double m_CurveLower;
        /// <summary>
        /// True between BeginUpdate and EndUpdate. While it is set, setters store values but raise
        /// no PropertyChanged.
        /// </summary>
        private bool m_Updating;

        public event PropertyChangedEventHandler PropertyChanged;

        public double Crux
        {
            get { return m_Crux; }
            set
            {
                // Each setter stores first and notifies second, and raises the event even when the
                // new value equals the old one. The other nine properties follow the same pattern.
                m_Crux = value;
                OnPropertyChanged(CruxProperty);
            }
        }

        public double DomesticInterest
        {
            get { return m_DomesticInterest; }
            set
            {
                m_DomesticInterest = value;
                OnPropertyChanged(DomesticInterestProperty);
            }
        }

        public double ForeignInterest
        {
            get { return m_ForeignInterest; }
            set
            {
                m_ForeignInterest = value;
                OnPropertyChanged(ForeingInterestProperty);
            }
        }

        public double AtTheMoney
        {
            get { return m_AtTheMoney; }
            set
            {
                m_AtTheMoney = value;
                OnPropertyChanged(AtTheMoneyProperty);
            }
        }

        public double StrikeIncrement
        {
            get { return m_StrikeIncrement; }
            set
            {
                m_StrikeIncrement = value;
                OnPropertyChanged(StrikeIncrementProperty);
            }
        }

        public double Spread
        {
            get { return m_Spread; }
            set
            {
                m_Spread = value;
                OnPropertyChanged(SpreadProperty);
            }
        }

        public double SlopeUpper
        {
            get { return m_SlopeUpper; }
            set
            {
                m_SlopeUpper = value;
                OnPropertyChanged(SlopeUpperProperty);
            }
        }

        public double SlopeLower
        {
            get { return m_SlopeLower; }
            set
            {
                m_SlopeLower = value;
                OnPropertyChanged(SlopeLowerProperty);
            }
        }

        public double CurveUpper
        {
            get { return m_CurveUpper; }
            set
            {
                m_CurveUpper = value;
                OnPropertyChanged(CurveUpperProperty); 
            }
        }

        public double CurveLower
        {
            get { return m_CurveLower; }
            set
            {
                m_CurveLower = value;
                OnPropertyChanged(CurveLowerProperty);
            }
        }

        /// <summary>
        /// The flag is a bool, not a counter, so an inner EndUpdate also ends suppression for an
        /// outer caller. EndUpdate does not raise the events that were skipped, so listeners miss
        /// those changes unless the caller informs them.
        /// </summary>
        public void BeginUpdate()
        {
            m_Updating = true;
        }

        public void EndUpdate()
        {
            m_Updating = false;
        }

        /// <summary>
        /// Example: this[SettingsInput.AtTheMoneyVolatility] reads and writes AtTheMoney. Any input
        /// without a case, such as NotSpecified, reads as 0.0 and ignores writes.
        /// </summary>
        public double this[SettingsInput input]
        {
            get
            {
                switch (input)
                {
                    case SettingsInput.Crux: return Crux;
                    case SettingsInput.AtTheMoneyVolatility: return AtTheMoney;
                    case SettingsInput.CurveLower: return CurveLower;
                    case SettingsInput.CurveUpper: return CurveUpper;
                    case SettingsInput.DomesticInterest: return DomesticInterest;
                    case SettingsInput.ForeignInterest: return ForeignInterest;
                    case SettingsInput.SlopeLower: return SlopeLower;
                    case SettingsInput.SlopeUpper: return SlopeUpper;
                    case SettingsInput.Spread: return Spread;
                    case SettingsInput.StrikeIncrement: return StrikeIncrement;
                    default: return 0.0;
                }
            }
            // Writes go through the property setters, so they raise PropertyChanged just like
            // direct assignment unless an update is in progress.
            set
            {
                switch (input)
                {
                    case SettingsInput.Crux: Crux = value; break;
                    case SettingsInput.AtTheMoneyVolatility: AtTheMoney = value;break;
                    case SettingsInput.CurveLower: CurveLower = value; break;
                    case SettingsInput.CurveUpper: CurveUpper = value; break;
                    case SettingsInput.DomesticInterest: DomesticInterest = value; break;
                    case SettingsInput.ForeignInterest: ForeignInterest = value; break;
                    case SettingsInput.SlopeLower: SlopeLower = value; break;
                    case SettingsInput.SlopeUpper: SlopeUpper = value; break;
                    case SettingsInput.Spread: Spread = value; break;
                    case SettingsInput.StrikeIncrement: StrikeIncrement = value; break;
                }
            }
        }

        /// <summary>
        /// Copies through the target's setters in the listed order. The target therefore raises one
        /// PropertyChanged per property, ten in all, unless the target itself is between
        /// BeginUpdate and EndUpdate. Throws ArgumentNullException for a null target.
        /// </summary>
        public void CopyTo(Settings settings)
        {
            if (settings == null)
            {
                throw new ArgumentNullException("settings");
            }
            settings.Crux = Crux;
            settings.DomesticInterest = DomesticInterest;
            settings.ForeignInterest = ForeignInterest;
            settings.AtTheMoney = AtTheMoney;
            settings.StrikeIncrement = StrikeIncrement;
            settings.Spread = Spread;
            settings.SlopeUpper = SlopeUpper;
            settings.SlopeLower = SlopeLower;
            settings.CurveUpper = CurveUpper;
            settings.CurveLower = CurveLower;
        }

        private void OnPropertyChanged(string property)
        {
            // Checked before looking for subscribers, so suppression applies whether or not anyone
            // listens.
            if (m_Updating)
            {
                return;
            }

            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(property));
            }
        }
    }
}
