/*
 * Maps each listed ResponseReason member to a localised message from Strings.Instance. The
 * constructor is private, so Instance is the only object of this converter. A value that is not a
 * ResponseReason, including null, converts to null, as does any member missing from the switch.
 * ConvertBack throws NotImplementedException.
 */
using Models;
using System;
using System.Globalization;
using System.Windows.Data;

namespace PTPresentation.Util
{
    /// <summary>
    /// ValueConversion only declares ResponseReason to string for tooling; it does not restrict
    /// what Convert receives, which is why the type test below is still needed.
    /// </summary>
    [ValueConversion(typeof(ResponseReason), typeof(string))]
    public class ResponseReasonEnumLocalizer : IValueConverter
    {
        public static readonly ResponseReasonEnumLocalizer Instance = new ResponseReasonEnumLocalizer();

        private ResponseReasonEnumLocalizer()
        {

        }

        /// <summary>
        /// Each message is read from Strings.Instance on every call rather than cached, so the text
        /// follows whatever Strings.Instance currently returns.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The type test also guards the unboxing cast, so a boxed int holding a matching
            // number is not accepted and converts to null.
            if (value is ResponseReason)
                switch ((ResponseReason) value)
                {
                    // ActionFail and ActionSuccess map to properties of the same name; every other
                    // case maps to the property named Error followed by the member's own name.
                    case ResponseReason.ActionFail:
                        return Strings.Instance.ActionFail;
                    case ResponseReason.ActionSuccess:
                        return Strings.Instance.ActionSuccess;
                    case ResponseReason.InvalidPrice:
                        return Strings.Instance.ErrorInvalidPrice;
                    case ResponseReason.InvalidStrike:
                        return Strings.Instance.ErrorInvalidStrike;
                    case ResponseReason.InvalidQuantity:
                        return Strings.Instance.ErrorInvalidQuantity;
                    case ResponseReason.InvalidPositionType:
                        return Strings.Instance.ErrorInvalidPositionType;
                    case ResponseReason.InvalidCurrency:
                        return Strings.Instance.ErrorInvalidCurrency;
                    case ResponseReason.InvalidBuyPutIndicator:
                        return Strings.Instance.ErrorInvalidBuyPutIndicator;
                    case ResponseReason.InvalidCommission:
                        return Strings.Instance.ErrorInvalidCommission;
                    case ResponseReason.InvalidFee:
                        return Strings.Instance.ErrorInvalidFee;
                    case ResponseReason.InvalidTraderType:
                        return Strings.Instance.ErrorInvalidTraderType;
                    case ResponseReason.PricesFailed:
                        return Strings.Instance.ErrorPricesFailed;
                    case ResponseReason.InvalidDate:
                        return Strings.Instance.ErrorInvalidDate;
                    case ResponseReason.InvalidDecimals:
                        return Strings.Instance.ErrorInvalidDecimals;
                    case ResponseReason.ProcessRunning:
                        return Strings.Instance.ErrorProcessRunning;
                    case ResponseReason.InsufficientFunds:
                        return Strings.Instance.ErrorInsufficientFunds;
                    case ResponseReason.MarginDeficitDiscrepency:
                        return Strings.Instance.ErrorMarginDeficitDiscrepency;
                    case ResponseReason.InvalidUnitTrade:
                        return Strings.Instance.ErrorInvalidUnitTrade;
                    case ResponseReason.NoLPConfigured:
                        return Strings.Instance.ErrorNoLPConfigured;
                    case ResponseReason.TransactionTimeout:
                        return Strings.Instance.ErrorTransactionTimeout;
                    case ResponseReason.TransactionRejectedByLP:
                        return Strings.Instance.ErrorTransactionRejectedByLP;
                    case ResponseReason.ProviderNotConnected:
                        return Strings.Instance.ErrorProviderNotConnected;
                    case ResponseReason.ProviderUnavailable:
                        return Strings.Instance.ErrorProviderUnavailable;
                    case ResponseReason.CannotPlaceTradesOnMultisiteAccount:
                        return Strings.Instance.ErrorCannotPlaceTradesOnMultisiteAccount;
                }
            return null;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
