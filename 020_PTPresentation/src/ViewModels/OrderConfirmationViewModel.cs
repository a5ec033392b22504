/*
 * Turns a filled-order confirmation into labelled rows for display. Assigning OrderConfirmation
 * rebuilds Items from scratch. Each label goes through GlobalizationConverter, and the values come
 * from the order, its instrument, the fill price, the fill time and the confirmation itself. Pair
 * is the immutable label and value holder used for each row.
 */
using PTPresentation.Util;
using System.Collections.Generic;
using Models;

namespace PTPresentation.ViewModels
{
    public class OrderConfirmationViewModel : ViewModel, FormViewModel {
        /// <summary>
        /// Optional: when it is null, as with the parameterless constructor, the notional row is
        /// left out.
        /// </summary>
        private readonly LotSizer lotSizer;

        public OrderConfirmationViewModel() {}

        public OrderConfirmationViewModel(OrderConfirmation orderConfirmation, LotSizer lotSizer) {
            this.lotSizer = lotSizer;
            // A null confirmation skips the setter entirely, so this constructor never assigns
            // Items in that case.
            if (orderConfirmation != null) {
                OrderConfirmation = orderConfirmation;
            }
        }

        public OrderConfirmation OrderConfirmation {
            get { return (OrderConfirmation)GetValue("OrderConfirmation"); }
            set {
                SetValue("OrderConfirmation", value);

                IList<Pair> items = new List<Pair>();
                // A null value still replaces Items, with an empty list.
                if (value != null) {
                    var instrument = value.Order.Instrument;
                    items.Add(new Pair(globalize("Order Type"), value.Order.OrderType));
                    items.Add(new Pair(globalize("Instrument"), instrument.Name + " (" + instrument.Description + ")"));
                    items.Add(new Pair(globalize("Side"), value.Order.Side));
                    items.Add(new Pair(globalize("Units"), value.Order.Amount));
                    // Notional is the unit count times the instrument's lot size, obtained through
                    // accept. For example, 3 units with a lot size of 100000 shows 300000.
                    if(lotSizer != null) items.Add(new Pair(globalize("Notional Amount"), value.Order.Amount * instrument.accept(lotSizer)));
                    items.Add(new Pair(globalize("Rate"), value.FillPrice));
                    // Converted to UTC before formatting, and the long time string shows the time
                    // of day without the date.
                    items.Add(new Pair(globalize("Time"), value.Time.ToUniversalTime().ToLongTimeString()));
                    items.Add(new Pair(globalize("Account"), value.Order.Account));
                    items.Add(new Pair(globalize("Confirmation"), value.Confirmation));
                }
                Items = items;
            }
        }

        public IList<Pair> Items {
            get { return (IList<Pair>)GetValue("Items"); }
            private set { SetValue("Items", value); }
        }

        private string globalize(string s) {
            return GlobalizationConverter.Globalize(s);
        }
    }

    public class Pair {
        public Pair(string key, object value) {
            Key = key;
            Value = value;
        }

        public string Key { get; private set; }
        public object Value { get; private set; }
    }
}
