/*
 * Holds the bindable state for one leg of an option order ticket: its long/short choice, quantity,
 * per-leg display strings and strike editing. Every property is stored and read by name through
 * the inherited GetValue/SetValue, so bindings see each change through that store.
 * UseDeltaForStrike is the only setter with logic. It switches the strike box between a price and
 * an absolute delta, converting the current box value through OptionQuote. It also swaps the box's
 * range, decimal places, increment and label. On a conversion failure it queues a rollback of the
 * flag instead of applying the new settings.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Controls;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;
using Models;
using Models.Application;
using PTPresentation.Util;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Adds leg-level fields to the options tab view model and reuses its OptionsStrike,
    /// OptionQuote and PTOptionSide members when switching strike modes.
    /// </summary>
    public class LegViewModel : OrderTicketOptionsTabViewModel
    {
        /// <summary>
        /// Starts the leg in price-strike mode with label "S", strike range 0 to 2000000000, a
        /// quantity of 1,000,000, the first long/short entry selected and the strike marked valid.
        /// </summary>
        public LegViewModel(decimal initialStrike): base(initialStrike)
        {
            IsLongShortControlEnabled = true;
            LongShortTypeSelectedIndex = 0;
            LongShortTypeExtSelectedIndex = 0;
            IsInverseSide = false;
            CallPutIsSelected = false;
            Quantity = 1000000.0;
            UpDownStrikeDecimalPlaces = 0;
            OptionsStrikeIncrementBackup = 0;
            MaxStrike = 2000000000;
            MinStrike = 0;
            UseDeltaForStrike = false;
            UseDeltaForStrikeText = "S";
            LegName = System.String.Empty;
            IsStrikeValid = true;
        }

        protected override void SetExpiryVisibilityCore(bool showDatePicker)
        {
        }

        #region Common properties

        public string CutTime
        {
            get { return (string) GetValue(nameof(CutTime)); }
            set { SetValue(nameof(CutTime), value); }
        }

        public ObservableCollection<PTListItem<string>> OptionsCutTimesCollection
        {
            get { return (ObservableCollection < PTListItem < string >> )GetValue(nameof(OptionsCutTimesCollection)); }
            set { SetValue(nameof(OptionsCutTimesCollection), value); }
        }

        public ObservableCollection<PTListItem<string>> LongShortTypesCollection
        {
            get { return (ObservableCollection < PTListItem < string >>)GetValue(nameof(LongShortTypesCollection)); }
            set { SetValue(nameof(LongShortTypesCollection), value); }
        }

        /// <summary>
        /// Looks up the entry of LongShortTypesCollection at LongShortTypeSelectedIndex, so it
        /// follows the index and is never stored itself.
        /// </summary>
        public PTListItem<string> SelectedLongShortType => GetItemByIndex(LongShortTypesCollection, LongShortTypeSelectedIndex);

        public int LongShortTypeSelectedIndex
        {
            get { return (int)GetValue(nameof(LongShortTypeSelectedIndex)); }
            set { SetValue(nameof(LongShortTypeSelectedIndex), value); }
        }

        public int LongShortTypeExtSelectedIndex
        {
            get { return (int)GetValue(nameof(LongShortTypeExtSelectedIndex)); }
            set { SetValue(nameof(LongShortTypeExtSelectedIndex), value); }
        }

        public bool IsLongShortControlEnabled
        {
            get { return (bool) GetValue(nameof(IsLongShortControlEnabled)); }
            set { SetValue(nameof(IsLongShortControlEnabled), value); }
        }

        public bool IsInverseSide
        {
            get { return (bool)GetValue(nameof(IsInverseSide));}
            set { SetValue(nameof(IsInverseSide), value);}
        }

        public bool IsDeltaHedgeAmountNumericUpDownEnabled
        {
            get { return (bool) GetValue(nameof(IsDeltaHedgeAmountNumericUpDownEnabled)); }
            set { SetValue(nameof(IsDeltaHedgeAmountNumericUpDownEnabled), value); }
        }
        #endregion
        #region Multi-leg tab

        public string LegName
        {
            get { return (string)GetValue(nameof(LegName)); }
            set { SetValue(nameof(LegName), value); }
        }
        public string Curr1
        {
            get { return (string)GetValue(nameof(Curr1)); }
            set { SetValue(nameof(Curr1), value); }
        }
        public string Curr2
        {
            get { return (string)GetValue(nameof(Curr2)); }
            set { SetValue(nameof(Curr2), value); }
        }
        public string QtyCurrency
        {
            get { return (string)GetValue(nameof(QtyCurrency)); }
            set { SetValue(nameof(QtyCurrency), value); }
        }
        public string VolString
        {
            get { return (string)GetValue(nameof(VolString)); }
            set { SetValue(nameof(VolString), value); }
        }
        public string FwdString
        {
            get { return (string)GetValue(nameof(FwdString)); }
            set { SetValue(nameof(FwdString), value); }
        }
        public string PremiumDateString
        {
            get { return (string)GetValue(nameof(PremiumDateString)); }
            set { SetValue(nameof(PremiumDateString), value); }
        }
        public string ThetaString
        {
            get { return (string)GetValue(nameof(ThetaString)); }
            set { SetValue(nameof(ThetaString), value); }
        }
        public string VegaString
        {
            get { return (string)GetValue(nameof(VegaString)); }
            set { SetValue(nameof(VegaString), value); }
        }
        public string GammaString
        {
            get { return (string)GetValue(nameof(GammaString)); }
            set { SetValue(nameof(GammaString), value); }
        }
        public string PercentFromATMString
        {
            get { return (string)GetValue(nameof(PercentFromATMString)); }
            set { SetValue(nameof(PercentFromATMString), value); }
        }
        public string ProbabilityPercentString
        {
            get { return (string)GetValue(nameof(ProbabilityPercentString)); }
            set { SetValue(nameof(ProbabilityPercentString), value); }
        }
        public string DeliveryDateString
        {
            get { return (string)GetValue(nameof(DeliveryDateString)); }
            set { SetValue(nameof(DeliveryDateString), value); }
        }
        public string FwdPointsString
        {
            get { return (string)GetValue(nameof(FwdPointsString)); }
            set { SetValue(nameof(FwdPointsString), value); }
        }
        public string DeltaString
        {
            get { return (string)GetValue(nameof(DeltaString)); }
            set { SetValue(nameof(DeltaString), value); }
        }
        public string DTEString
        {
            get { return (string)GetValue(nameof(DTEString)); }
            set { SetValue(nameof(DTEString), value); }
        }
        public string LegCostString
        {
            get { return (string)GetValue(nameof(LegCostString)); }
            set { SetValue(nameof(LegCostString), value); }
        }
        public string CounterCurrencyString
        {
            get { return (string)GetValue(nameof(CounterCurrencyString)); }
            set { SetValue(nameof(CounterCurrencyString), value); }
        }
        public bool CallPutIsSelected
        {
            get { return (bool)GetValue(nameof(CallPutIsSelected)); }
            set { SetValue(nameof(CallPutIsSelected), value); }
        }

        public bool IsStrikeValid
        {
            get { return (bool)GetValue(nameof(IsStrikeValid));}
            set { SetValue(nameof(IsStrikeValid), value); }
        }

        /// <summary>
        /// A leg is valid only when the strike is valid and the quote does not report NoData. When
        /// OptionQuote is null, the null-conditional compares null with NoData, which is unequal,
        /// so a leg with a valid strike and no quote still counts as valid.
        /// </summary>
        public bool IsValid => IsStrikeValid && OptionQuote?.Status() != PriceDataStatus.NoData;

        /// <summary>
        /// Toggles whether the strike box holds a strike price (false) or an absolute delta (true).
        /// The setter converts the box's current value into the other unit and then reshapes the
        /// box to fit it.
        /// </summary>
        public bool UseDeltaForStrike
        {
            get { return (bool) GetValue(nameof(UseDeltaForStrike)); }
            set
            {
                // The -99 sentinels stay in place when OptionQuote is null. tempStrike (-99) is
                // then below either mode's minimum (0), so the strike box keeps its value.
                decimal tempStrike = -99;
                decimal tempMinimum = -99;
                decimal tempMaximum = -99;
                int tempDecimalPlaces = 0;
                decimal tempIncrement = 0;
                var tempText = "";
                bool noError = true;

                // Leaving delta mode: the box's current value is a delta that must become a price,
                // and the price-mode limits are restored from MinStrike, MaxStrike and the saved
                // increment.
                if (!value)
                {
                    tempMinimum = MinStrike;
                    tempMaximum = MaxStrike;
                    tempDecimalPlaces = OptionsStrikeDecimalPlaces;
                    tempIncrement = OptionsStrikeIncrementBackup;
                    tempText = "S";
                    if (OptionQuote != null)
                    {
                        var strikeValue = OptionsStrike;
                        try
                        {
                            // The delta is signed by option side before the quote solves for a
                            // strike. A box value of 0.25 is passed as 0.25 for a Call and -0.25
                            // otherwise, and the resulting StrikePrice becomes the new box value.
                            OptionQuote.SetStrikeFromDelta((PTOptionSide == BridgeTraderOptionType.Call ? 1 : -1) * (double)(strikeValue));
                            tempStrike = (decimal)OptionQuote.StrikePrice;
                        }
                        catch (Exception e)
                        {
                            ApplicationModel.AppMsgBox.LogErrorMsg("Unable to set strike from delta, cancelling operation", e);
                            // If the delta conversion throws, the quote is priced from the box's
                            // delta again, as the flag is rolled back to delta mode below.
                            OptionQuote.Delta = (PTOptionSide == BridgeTraderOptionType.Call ? 1 : -1) * (double)(strikeValue);
                            noError = false;
                        }
                    }

                }
                else
                {
                    // Entering delta mode: the box is limited to 0 through 1, with two decimals
                    // and steps of 0.05, and is labelled with the delta symbol.
                    tempMinimum = 0;
                    tempMaximum = 1;
                    tempDecimalPlaces = 2;
                    tempIncrement = (decimal)0.05;
                    tempText = Util.Strings.Instance.DeltaSymbol;
                    if (OptionQuote != null)
                    {
                        try
                        {
                            // The quote's delta is read as an absolute value because the box range
                            // starts at 0. A put delta of -0.30 shows as 0.30, and the side is
                            // reapplied when switching back.
                            tempStrike = (decimal) System.Math.Abs(OptionQuote.GreekData(GreekValueTypes.gvDeltaNoSpot));
                        }
                        catch (Exception e)
                        {
                            ApplicationModel.AppMsgBox.LogErrorMsg("Unable to get delta from strike, cancelling operation", e);
                            noError = false;
                        }
                    }
                    
                }
                // The flag is stored without notification. The notification is raised only once
                // the outcome is known: right away on success, or through the deferred rollback on
                // failure.
                SetValue(nameof(UseDeltaForStrike), value, raisePropertyChanged: false);
                if (!noError)
                {
                    // The rollback sets the flag back to the old mode, this time with the normal
                    // notification, and marks the strike invalid so IsValid turns false.
                    Action action = () =>
                    {
                        SetValue(nameof(UseDeltaForStrike), !value);
                        IsStrikeValid = false;
                    };
                    // BeginInvoke queues the rollback on the current thread's dispatcher at
                    // ContextIdle priority. It therefore runs after this setter has returned, not
                    // inside it.
                    System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvoke(action,
                        System.Windows.Threading.DispatcherPriority.ContextIdle);
                }
                else
                {
                    OnPropertyChanged(nameof(UseDeltaForStrike));
                    IsStrikeValid = true;
                    // The range is opened to 0 through 2000000000 before OptionsStrike is written
                    // and narrowed only afterwards. The new value is thus never assigned while the
                    // other mode's bounds, such as the delta range 0 to 1, are still in force.
                    OptionsStrikeMinimum = 0;
                    OptionsStrikeMaximum = 2000000000;
                    // The guard skips the write when no conversion ran and tempStrike is still
                    // -99.
                    if (tempStrike >= tempMinimum)
                        OptionsStrike = tempStrike;
                    OptionsStrikeMinimum = tempMinimum;
                    OptionsStrikeMaximum = tempMaximum;
                    UpDownStrikeDecimalPlaces = tempDecimalPlaces;
                    OptionsStrikeIncrement = tempIncrement;
                    UseDeltaForStrikeText = tempText;
                }
            }
        }

        public string UseDeltaForStrikeText
        {
            get { return (string)GetValue(nameof(UseDeltaForStrikeText)); }
            set { SetValue(nameof(UseDeltaForStrikeText), value); }
        }

        public int UpDownStrikeDecimalPlaces
        {
            get { return (int) GetValue(nameof(UpDownStrikeDecimalPlaces)); }
            set { SetValue(nameof(UpDownStrikeDecimalPlaces), value); }
        }

        public string CallPutString
        {
            get { return (string)GetValue(nameof(CallPutString)); }
            set { SetValue(nameof(CallPutString), value); }
        }

        public double Quantity
        {
            get { return (double)GetValue(nameof(Quantity)); }
            set { SetValue(nameof(Quantity), value); }
        }
        public int LegNumber
        {
            get { return (int)GetValue(nameof(LegNumber)); }
            set { SetValue(nameof(LegNumber), value); }
        }
        /// <summary>
        /// MaxStrike and MinStrike are the price-mode bounds that UseDeltaForStrike restores when
        /// delta mode is switched off.
        /// </summary>
        public decimal MaxStrike
        {
            get { return (decimal)GetValue(nameof(MaxStrike)); }
            set { SetValue(nameof(MaxStrike), value); }
        }
        public decimal MinStrike
        {
            get { return (decimal)GetValue(nameof(MinStrike)); }
            set { SetValue(nameof(MinStrike), value); }
        }
        #endregion
    }
}
