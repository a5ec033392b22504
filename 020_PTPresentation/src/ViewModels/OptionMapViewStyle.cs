/*
 * Holds the option map's colors, font and row height as one shared, bindable style object reached
 * through Instance. Every value lives in a static field, so all readers in the process see the
 * same values. Each property setter stores its value and then raises PropertyChanged with the
 * property's name, so bindings refresh at once. SetPropertyColor lets callers set any color from
 * an enum member and four ARGB bytes, while the font family, font weight and row height are set
 * through their own properties.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;

namespace PTPresentation.ViewModels
{
    public class OptionMapViewStyle : INotifyPropertyChanged
    {
        #region private instance variables

        /// <summary>
        /// Static defaults in effect until a setter runs: grid, header, row and cell text is White
        /// on Black, cell main text is DarkGreen, and the map background runs from White at the top
        /// to WhiteSmoke at the bottom.
        /// </summary>
        private static Color mapBackgroundTopGradientColor = Colors.White;
        private static Color mapBackgroundBottomGradientColor = Colors.WhiteSmoke;
        private static Color gridForegroundColor = Colors.White;
        private static Color gridColumnBackgroundColor = Colors.Black;
        private static Color gridCellHeaderForegroundColor = Colors.White;
        private static Color gridCellHeader2ForegroundColor = Colors.White;
        private static Color gridBackgroundColor = Colors.Black;
        private static Color headerRowForegroundColor = Colors.White;
        private static Color headerRowBackgroundColor = Colors.Black;
        private static Color headerCellForegroundColor = Colors.White;
        private static Color headerCellBackgroundColor = Colors.Black;
        private static Color rowForegroundColor = Colors.White;
        private static Color rowBackgroundColor = Colors.Black;
        /// <summary>
        /// FromRgb sets alpha to 255, so this default is fully opaque like the named colors around
        /// it.
        /// </summary>
        private static Color rowBorderColor = Color.FromRgb(255, 179, 179);
        private static Color cellForegroundColor = Colors.White;
        private static Color cellBackgroundColor = Colors.Black;
        private static Color cellMainTextColor = Colors.DarkGreen;
        private static Color productTextForegroundColor = Colors.Black;
        private static Color openPositionsCheckBoxForegroundColor = Colors.Gold;
        private static Color openPositionsCheckBoxBackgroundColor = Colors.LawnGreen;
        private static Color pendingOrdersCheckBoxForegroundColor = Colors.Gold;
        private static Color pendingOrdersCheckBoxBackgroundColor = Colors.Aqua;
        private static Color axesCheckBoxForegroundColor = Colors.Gold;
        private static Color axesCheckBoxBackgroundColor = Colors.Gold;
        private static Color useMidpointCheckBoxForegroundColor = Colors.Black;
        private static Color useMidpointCheckBoxBackgroundColor = Colors.LawnGreen;
        private static Color orderStatusBorderColor = Colors.DarkGray;
        /// <summary>
        /// A single FontFamily object shared by every reader of TextBlockFontFamily.
        /// </summary>
        private static FontFamily textBlockFontFamily = new FontFamily("Tahoma");
        private static FontWeight textBlockFontWeight = FontWeights.Normal;
        private static int rowMinHeight = 24;

        /// <summary>
        /// The one instance; static initializers run in textual order, so the fields above are
        /// already set when it is built.
        /// </summary>
        private static OptionMapViewStyle instance = new OptionMapViewStyle();

        #endregion

        #region public properties

        /// <summary>
        /// An instance event on the single object, so one subscription through Instance hears about
        /// every style change in the process.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Private, so Instance is the only way to reach the style.
        /// </summary>
        private OptionMapViewStyle()
        {
        }

        /// <summary>
        /// Returns the same object on every call; because the backing values are static, reading a
        /// property through it is the same as reading its field.
        /// </summary>
        public static OptionMapViewStyle Instance
        {
            get
            {
                return instance;
            }
        }
        /// <summary>
        /// Maps an enum member to its color property and builds the color with Color.FromArgb,
        /// where A is alpha: 255 is opaque and 0 fully transparent. Each case assigns through the
        /// property rather than the field, so PropertyChanged fires just as for a direct set. For
        /// example, (MapBackgroundTopGradientColor, 255, 0, 0, 255) sets BackgroundTopGradientColor
        /// to opaque blue.
        /// </summary>
        public void SetPropertyColor(OptionMapViewColorProperties property, byte A, byte R, byte G, byte B)
        {
            switch (property)
            {
                // The two map background members drop the Map prefix in their property names,
                // though the backing fields keep it.
                case OptionMapViewColorProperties.MapBackgroundTopGradientColor:
                    this.BackgroundTopGradientColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.MapBackgroundBottomGradientColor:
                    this.BackgroundBottomGradientColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.GridForegroundColor:
                    this.GridForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.GridBackgroundColor:
                    this.GridBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.GridColumnBackgroundColor:
                    this.GridColumnBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.GridCellHeaderForegroundColor:
                    this.GridCellHeaderForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.GridCellHeader2ForegroundColor:
                    this.GridCellHeader2ForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.HeaderRowForegroundColor:
                    this.HeaderRowForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.HeaderRowBackgroundColor:
                    this.HeaderRowBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.HeaderCellForegroundColor:
                    this.HeaderCellForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.HeaderCellBackgroundColor:
                    this.HeaderCellBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.RowForegroundColor:
                    this.RowForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.RowBackgroundColor:
                    this.RowBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.RowBorderColor:
                    this.RowBorderColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.CellForegroundColor:
                    this.CellForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.CellBackgroundColor:
                    this.CellBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.CellMainTextColor:
                    this.CellMainTextColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.ProductTextForegroundColor:
                    this.ProductTextForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.OpenPositionsCheckBoxForegroundColor:
                    this.OpenPositionsCheckBoxForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.OpenPositionsCheckBoxBackgroundColor:
                    this.OpenPositionsCheckBoxBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.PendingOrdersCheckBoxForegroundColor:
                    this.PendingOrdersCheckBoxForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.PendingOrdersCheckBoxBackgroundColor:
                    this.PendingOrdersCheckBoxBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.AxesCheckBoxForegroundColor:
                    this.AxesCheckBoxForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.AxesCheckBoxBackgroundColor:
                    this.AxesCheckBoxBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.UseMidpointCheckBoxForegroundColor:
                    this.UseMidpointCheckBoxForegroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.UseMidpointCheckBoxBackgroundColor:
                    this.UseMidpointCheckBoxBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case OptionMapViewColorProperties.OrderStatusBorderColor:
                    this.OrderStatusBorderColor = Color.FromArgb(A, R, G, B);
                    break;
                // Enum members not listed above are ignored and raise no event.
                default:
                    break;
            }
        }
        /// <summary>
        /// Like every setter here, stores the value and notifies even when it equals the current
        /// one, so repeating a call still refreshes bindings.
        /// </summary>
        public Color BackgroundTopGradientColor
        {
            get
            {
                return mapBackgroundTopGradientColor;
            }
            set
            {
                // The field is written before the event is raised, so a handler reading the
                // property during the event already sees the new value.
                mapBackgroundTopGradientColor = value;
                OnPropertyChanged("BackgroundTopGradientColor");
            }
        }

        /// <summary>
        /// Pairs with BackgroundTopGradientColor; defaults to WhiteSmoke and is reached through the
        /// MapBackgroundBottomGradientColor member.
        /// </summary>
        public Color BackgroundBottomGradientColor
        {
            get
            {
                return mapBackgroundBottomGradientColor;
            }
            set
            {
                mapBackgroundBottomGradientColor = value;
                OnPropertyChanged("BackgroundBottomGradientColor");
            }
        }

        /// <summary>
        /// Color is a struct, so this getter returns a copy; changing the copy does not touch the
        /// shared style.
        /// </summary>
        public Color GridForegroundColor
        {
            get
            {
                return gridForegroundColor;
            }
            set
            {
                gridForegroundColor = value;
                OnPropertyChanged("GridForegroundColor");
            }
        }

        /// <summary>
        /// Defaults to Black, matching GridColumnBackgroundColor; the two are separate fields, so
        /// changing one leaves the other Black.
        /// </summary>
        public Color GridBackgroundColor
        {
            get
            {
                return gridBackgroundColor;
            }
            set
            {
                gridBackgroundColor = value;
                OnPropertyChanged("GridBackgroundColor");
            }
        }

        public Color GridColumnBackgroundColor
        {
            get
            {
                return gridColumnBackgroundColor;
            }
            set
            {
                gridColumnBackgroundColor = value;
                OnPropertyChanged("GridColumnBackgroundColor");
            }
        }

        /// <summary>
        /// This and GridCellHeader2ForegroundColor are separate values that both default to White
        /// and map to their own enum members.
        /// </summary>
        public Color GridCellHeaderForegroundColor
        {
            get
            {
                return gridCellHeaderForegroundColor;
            }
            set
            {
                gridCellHeaderForegroundColor = value;
                OnPropertyChanged("GridCellHeaderForegroundColor");
            }
        }

        public Color GridCellHeader2ForegroundColor
        {
            get
            {
                return gridCellHeader2ForegroundColor;
            }
            set
            {
                gridCellHeader2ForegroundColor = value;
                OnPropertyChanged("GridCellHeader2ForegroundColor");
            }
        }

        /// <summary>
        /// Header row and header cell each have their own foreground and background pair, all
        /// defaulting to White on Black.
        /// </summary>
        public Color HeaderRowForegroundColor
        {
            get
            {
                return headerRowForegroundColor;
            }
            set
            {
                headerRowForegroundColor = value;
                OnPropertyChanged("HeaderRowForegroundColor");
            }
        }

        public Color HeaderRowBackgroundColor
        {
            get
            {
                return headerRowBackgroundColor;
            }
            set
            {
                headerRowBackgroundColor = value;
                OnPropertyChanged("HeaderRowBackgroundColor");
            }
        }

        public Color HeaderCellForegroundColor
        {
            get
            {
                return headerCellForegroundColor;
            }
            set
            {
                headerCellForegroundColor = value;
                OnPropertyChanged("HeaderCellForegroundColor");
            }
        }

        public Color HeaderCellBackgroundColor
        {
            get
            {
                return headerCellBackgroundColor;
            }
            set
            {
                headerCellBackgroundColor = value;
                OnPropertyChanged("HeaderCellBackgroundColor");
            }
        }

        /// <summary>
        /// The row pair defaults to White on Black, the same as the grid.
        /// </summary>
        public Color RowForegroundColor
        {
            get
            {
                return rowForegroundColor;
            }
            set
            {
                rowForegroundColor = value;
                OnPropertyChanged("RowForegroundColor");
            }
        }

        public Color RowBackgroundColor
        {
            get
            {
                return rowBackgroundColor;
            }
            set
            {
                rowBackgroundColor = value;
                OnPropertyChanged("RowBackgroundColor");
            }
        }

        /// <summary>
        /// The only default built from RGB bytes rather than a named color; a SetPropertyColor call
        /// replaces it whole, alpha included.
        /// </summary>
        public Color RowBorderColor
        {
            get
            {
                return rowBorderColor;
            }
            set
            {
                rowBorderColor = value;
                OnPropertyChanged("RowBorderColor");
            }
        }

        /// <summary>
        /// Cell colors are stored apart from row colors, so changing RowBackgroundColor leaves
        /// CellBackgroundColor as it was.
        /// </summary>
        public Color CellForegroundColor
        {
            get
            {
                return cellForegroundColor;
            }
            set
            {
                cellForegroundColor = value;
                OnPropertyChanged("CellForegroundColor");
            }
        }

        public Color CellBackgroundColor
        {
            get
            {
                return cellBackgroundColor;
            }
            set
            {
                cellBackgroundColor = value;
                OnPropertyChanged("CellBackgroundColor");
            }
        }

        /// <summary>
        /// Defaults to DarkGreen, the one cell color that is neither black nor white.
        /// </summary>
        public Color CellMainTextColor
        {
            get
            {
                return cellMainTextColor;
            }
            set
            {
                cellMainTextColor = value;
                OnPropertyChanged("CellMainTextColor");
            }
        }

        /// <summary>
        /// Defaults to Black, unlike the White text defaults for grid, header, row and cell.
        /// </summary>
        public Color ProductTextForegroundColor
        {
            get
            {
                return productTextForegroundColor;
            }
            set
            {
                productTextForegroundColor = value;
                OnPropertyChanged("ProductTextForegroundColor");
            }
        }

        /// <summary>
        /// Of the four check box pairs, open positions, pending orders and axes default to Gold
        /// text and use-midpoint to Black; their backgrounds default to LawnGreen, Aqua, Gold and
        /// LawnGreen in that order.
        /// </summary>
        public Color OpenPositionsCheckBoxForegroundColor
        {
            get
            {
                return openPositionsCheckBoxForegroundColor;
            }
            set
            {
                openPositionsCheckBoxForegroundColor = value;
                OnPropertyChanged("OpenPositionsCheckBoxForegroundColor");
            }
        }

        public Color OpenPositionsCheckBoxBackgroundColor
        {
            get
            {
                return openPositionsCheckBoxBackgroundColor;
            }
            set
            {
                openPositionsCheckBoxBackgroundColor = value;
                OnPropertyChanged("OpenPositionsCheckBoxBackgroundColor");
            }
        }

        /// <summary>
        /// Defaults to Gold, like the open positions and axes foregrounds.
        /// </summary>
        public Color PendingOrdersCheckBoxForegroundColor
        {
            get
            {
                return pendingOrdersCheckBoxForegroundColor;
            }
            set
            {
                pendingOrdersCheckBoxForegroundColor = value;
                OnPropertyChanged("PendingOrdersCheckBoxForegroundColor");
            }
        }

        public Color PendingOrdersCheckBoxBackgroundColor
        {
            get
            {
                return pendingOrdersCheckBoxBackgroundColor;
            }
            set
            {
                pendingOrdersCheckBoxBackgroundColor = value;
                OnPropertyChanged("PendingOrdersCheckBoxBackgroundColor");
            }
        }

        /// <summary>
        /// Foreground and background both default to Gold.
        /// </summary>
        public Color AxesCheckBoxForegroundColor
        {
            get
            {
                return axesCheckBoxForegroundColor;
            }
            set
            {
                axesCheckBoxForegroundColor = value;
                OnPropertyChanged("AxesCheckBoxForegroundColor");
            }
        }

        public Color AxesCheckBoxBackgroundColor
        {
            get
            {
                return axesCheckBoxBackgroundColor;
            }
            set
            {
                axesCheckBoxBackgroundColor = value;
                OnPropertyChanged("AxesCheckBoxBackgroundColor");
            }
        }

        /// <summary>
        /// The one check box foreground that defaults to Black rather than Gold.
        /// </summary>
        public Color UseMidpointCheckBoxForegroundColor
        {
            get
            {
                return useMidpointCheckBoxForegroundColor;
            }
            set
            {
                useMidpointCheckBoxForegroundColor = value;
                OnPropertyChanged("UseMidpointCheckBoxForegroundColor");
            }
        }

        /// <summary>
        /// Defaults to LawnGreen, the same as the open positions background.
        /// </summary>
        public Color UseMidpointCheckBoxBackgroundColor
        {
            get
            {
                return useMidpointCheckBoxBackgroundColor;
            }
            set
            {
                useMidpointCheckBoxBackgroundColor = value;
                OnPropertyChanged("UseMidpointCheckBoxBackgroundColor");
            }
        }

        /// <summary>
        /// Private setter: outside code changes this color only through the OrderStatusBorderColor
        /// case of SetPropertyColor.
        /// </summary>
        public Color OrderStatusBorderColor
        {
            get
            {
                return orderStatusBorderColor;
            }
            private set
            {
                orderStatusBorderColor = value;
                OnPropertyChanged("OrderStatusBorderColor");
            }
        }

        /// <summary>
        /// Not covered by SetPropertyColor; the FontFamily is stored by reference, and the same
        /// object is returned to every reader.
        /// </summary>
        public FontFamily TextBlockFontFamily
        {
            get
            {
                return textBlockFontFamily;
            }
            set
            {
                // Accepts any FontFamily, null included, without checking.
                textBlockFontFamily = value;
                OnPropertyChanged("TextBlockFontFamily");
            }
        }

        /// <summary>
        /// FontWeight is a struct defaulting to FontWeights.Normal, and like the font family it is
        /// set only through this property.
        /// </summary>
        public FontWeight TextBlockFontWeight
        {
            get
            {
                return textBlockFontWeight;
            }
            set
            {
                textBlockFontWeight = value;
                OnPropertyChanged("TextBlockFontWeight");
            }
        }

        /// <summary>
        /// Defaults to 24 and is stored without a range check, so zero or negative values are kept
        /// as given.
        /// </summary>
        public int RowMinHeight
        {
            get
            {
                return rowMinHeight;
            }
            set
            {
                rowMinHeight = value;
                OnPropertyChanged("RowMinHeight");
            }
        }

        /// <summary>
        /// Copies the handler to a local first, so a subscriber removed between the null check and
        /// the call cannot cause a NullReferenceException.
        /// </summary>
        private void OnPropertyChanged(string name)
        {
            var propertyChanged = PropertyChanged;
            if (propertyChanged != null)
            {
                // The sender is always the single instance, and the name passed in must match the
                // property name for bindings on it to refresh.
                propertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }
        #endregion
    }

}
