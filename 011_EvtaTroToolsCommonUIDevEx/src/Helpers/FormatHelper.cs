/*
 * Maps DoubleFormat values to .NET numeric format strings and to DevExpress NumericFormat values,
 * and applies them to DevExpress editors and grid columns. Each control setter checks
 * InvokeRequired and, when called off the UI thread, calls itself again through Invoke with a
 * matching private delegate, then writes to the control's Properties. Spin and date editors get an
 * edit mask that doubles as the display format, using the current UI culture. Other editors and
 * grid columns get custom FormatInfo from the inherited GetCustomFormatString.
 */
using System;
using System.Globalization;
using System.Threading;
using DevExpress.Utils;
using DevExpress.XtraCharts;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    public class FormatHelper : EvtaTro.Tools.Common.UI.Helpers.FormatHelper
    {
        /// <summary>
        /// These are standard .NET "n" specifiers: digit grouping plus the stated number of
        /// decimals, so n2 shows 1234.5 as 1,234.50 in en-US.
        /// </summary>
        private const string NUMERIC_TWO = "n2";
        private const string NUMERIC_FOUR = "n4";
        private const string NUMERIC_ZERO = "n0";
        private const string NUMERIC_THREE = "n3";
        private const string NUMERIC_FIVE = "n5";

        /// <summary>
        /// Integer, IntegerWithoutDigitGrouping and PricesInScientificNotation give n0. Money and
        /// any other value not listed throw.
        /// </summary>
        public static string GetNumericFormatString(DoubleFormat doubleFormat)
        {
            switch (doubleFormat)
            {
                // Pips shows four decimals. The "p" and "c" specifiers take their symbol and
                // decimals from the culture, and "p" multiplies by 100.
                case DoubleFormat.Pips:
                    return NUMERIC_FOUR;
                case DoubleFormat.Integer:
                    return NUMERIC_ZERO;
                case DoubleFormat.Percentage:
                    return "p";
                case DoubleFormat.Currency:
                    return "c";
                case DoubleFormat.IntegerWithoutDigitGrouping:
                    return NUMERIC_ZERO;
                case DoubleFormat.Double3:
                    return NUMERIC_THREE;
                case DoubleFormat.Double5:
                    return NUMERIC_FIVE;
                case DoubleFormat.Decimal:
                    return NUMERIC_TWO;
                case DoubleFormat.PricesInScientificNotation:
                    return NUMERIC_ZERO;
                default:
                    throw new ApplicationException("Format not supported: " + doubleFormat);
            }
        }

        /// <summary>
        /// The signature matches the SpinEdit overload, so Invoke can call that overload back on
        /// the UI thread.
        /// </summary>
        private delegate void SetSpinEditFormatDelegate(SpinEdit edit, DoubleFormat format);
        public static void SetSpinEditFormat(SpinEdit edit, int precision)
        {
            // GetDoubleFormatForPrecision turns the precision into a DoubleFormat first.
            SetSpinEditFormat(edit, GetDoubleFormatForPrecision(precision));
        }

        public static void SetSpinEditFormat(SpinEdit edit, DoubleFormat format)
        {
            // Invoke runs this same method synchronously on the control's thread. There
            // InvokeRequired is false, so the else branch does the work.
            if (edit.InvokeRequired)
            {
                edit.Invoke(new SetSpinEditFormatDelegate(SetSpinEditFormat), edit, format);
            }
            else
            {
                SetSpinEditFormat(edit.Properties, format);
            }
        }

        public static void SetSpinEditFormat(RepositoryItemSpinEdit properties, DoubleFormat format)
        {
            // The format string is resolved before any mask property changes, so an unsupported
            // format throws and leaves the mask untouched.
            var displayFormat = GetNumericFormatString(format);
            properties.Mask.EditMask = displayFormat;
            properties.Mask.UseMaskAsDisplayFormat = true;
            // Separators follow the UI culture, not the formatting culture.
            properties.Mask.Culture = Thread.CurrentThread.CurrentUICulture;
        }

        private delegate void SetEditorFormatDelegate(BaseEdit edit, DoubleFormat doubleFormat);
        public static void SetEditorFormat(BaseEdit edit, DoubleFormat doubleFormat)
        {
            if (edit.InvokeRequired)
            {
                edit.Invoke(new SetEditorFormatDelegate(SetEditorFormat), edit, doubleFormat);
            }
            else
            {
                // Display and edit formats get the same pattern, so a value looks the same while
                // it is being edited.
                InitFormatInfo(edit.Properties.DisplayFormat, doubleFormat);
                InitFormatInfo(edit.Properties.EditFormat, doubleFormat);
            }
        }

        private delegate void SetLookUpEditFormatDelegate(LookUpEdit edit, DoubleFormat doubleFormat);
        public static void SetLookUpEditFormat(LookUpEdit edit, DoubleFormat doubleFormat)
        {
            if (edit.InvokeRequired)
            {
                edit.Invoke(new SetLookUpEditFormatDelegate(SetLookUpEditFormat), edit, doubleFormat);
            }
            else
            {
                SetEditorFormat(edit, doubleFormat);
                // A lookup with no columns gets only the editor formats. If GetNumericFormatString
                // throws, the editor formats already set by SetEditorFormat stay in place.
                if (edit.Properties.Columns.Count > 0)
                {
                    edit.Properties.Columns[0].FormatType = FormatType.Numeric;
                    edit.Properties.Columns[0].FormatString = GetNumericFormatString(doubleFormat);
                }
            }
        }

        private delegate void SetDateEditFormatDelegate(DateEdit edit, string format);
        public static void SetDateEditFormat(DateEdit edit, string format)
        {
            if (edit.InvokeRequired)
            {
                edit.Invoke(new SetDateEditFormatDelegate(SetDateEditFormat), edit, format);
            }
            else
            {
                SetDateEditFormat(edit.Properties, format);
            }
        }

        public static void SetDateEditFormat(RepositoryItemDateEdit edit, string format)
        {
            // Defaults to the current UI culture, like the spin editor mask.
            SetDateEditFormat(edit, format, Thread.CurrentThread.CurrentUICulture);
        }

        public static void SetDateEditFormat(RepositoryItemDateEdit edit, string format, CultureInfo culture)
        {
            edit.Mask.EditMask = format;
            edit.Mask.UseMaskAsDisplayFormat = true;
            edit.Mask.Culture = culture;
        }

        private delegate void SetComboEditFormatDelegate(ComboBoxEdit edit, DoubleFormat doubleFormat);
        public static void SetComboEditFormat(ComboBoxEdit edit, DoubleFormat doubleFormat)
        {
            if (edit.InvokeRequired)
            {
                edit.Invoke(new SetComboEditFormatDelegate(SetComboEditFormat), edit, doubleFormat);
            }
            else
            {
                // Same work as SetEditorFormat, but marshalled through its own delegate type.
                SetEditorFormat(edit, doubleFormat);
            }
        }

        public static void SetColumnFormat(GridColumn column, DoubleFormat format)
        {
            // Only the display format is set, and there is no thread check here.
            InitFormatInfo(column.DisplayFormat, format);
        }

        private static void InitFormatInfo(FormatInfo info, DoubleFormat doubleFormat)
        {
            info.FormatString = GetCustomFormatString(doubleFormat);
            // The Custom type makes the control use FormatString as a custom pattern.
            info.FormatType = FormatType.Custom;
        }

        public static NumericFormat GetNumericFormat(DoubleFormat doubleFormat)
        {
            // Unlike GetNumericFormatString this never throws: Integer, Pips and any other format
            // not listed fall back to FixedPoint.
            switch (doubleFormat)
            {
                case DoubleFormat.Currency:
                    return NumericFormat.Currency;
                case DoubleFormat.Percentage:
                    return NumericFormat.Percent;
                case DoubleFormat.Money:
                    return NumericFormat.Currency;
                case DoubleFormat.PricesInScientificNotation:
                    return NumericFormat.Number;
                default:
                    return NumericFormat.FixedPoint;
            }
        }

        public static string FormatStringDouble(double value, string formatString)
        {
            // Uses the current thread culture, so "n2" gives 1,234.50 in en-US.
            return value.ToString(formatString);
        }
    }

    /// <summary>
    /// The FormatHelper setters in the extension form their callers use (FormatHelper itself
    /// cannot hold extension methods, as it derives from the common FormatHelper).
    /// </summary>
    public static class FormatHelperExtensions
    {
        /// <summary>
        /// Each extension forwards unchanged, so the thread marshalling still happens inside
        /// FormatHelper.
        /// </summary>
        public static void SetSpinEditFormat(this SpinEdit edit, DoubleFormat format) => FormatHelper.SetSpinEditFormat(edit, format);
        public static void SetLookUpEditFormat(this LookUpEdit edit, DoubleFormat doubleFormat) => FormatHelper.SetLookUpEditFormat(edit, doubleFormat);
        public static void SetComboEditFormat(this ComboBoxEdit edit, DoubleFormat doubleFormat) => FormatHelper.SetComboEditFormat(edit, doubleFormat);
    }
}
