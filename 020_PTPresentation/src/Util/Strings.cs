/*
 * Supplies localized UI text through one shared object whose properties views can bind to. Each
 * text property passes a fixed key to GetString. GetString tries the PTStrings table under the
 * key's ResourceMap entry, then the same table under the raw key, then the assembly's embedded
 * resources, and finally returns the key with underscores turned into spaces. Assigning PTStrings
 * or Culture raises PropertyChanged for every public property, so bound views re-read all text at
 * once. The culture field and the PTStrings reference are shared by all getters; until they are
 * assigned, lookups use a null culture and skip the table steps.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using CybeBex.Strings;
using System.Resources;

namespace PTPresentation.Util
{
    /// <summary>
    /// Nothing is cached here. Every property read repeats the full lookup chain, which is why a
    /// single round of change notifications is enough to refresh bound text after a source or
    /// culture change.
    /// </summary>
    public class Strings : INotifyPropertyChanged
    {
        /// <summary>
        /// Null until ResourceManager is first read. After that it holds the same instance for the
        /// life of this object.
        /// </summary>
        private ResourceManager resourceMan;
        /// <summary>
        /// Culture that every property getter hands to GetString. While it is null,
        /// ResourceManager.GetString uses the current thread's UI culture. It has no effect on the
        /// PTStrings steps, which take no culture at all.
        /// </summary>
        private CultureInfo resourceCulture;

        /// <summary>
        /// Maps the short keys used by the properties to the entry names looked up in PTStrings.
        /// Keys must be unique: the collection initializer calls Add, so a repeated key throws
        /// during type initialization and the class becomes unusable. Values may repeat, as with
        /// click_one and click_one_verbose, or type and order_type, which therefore show the same
        /// text. A key absent from this map is still tried as-is against PTStrings and the
        /// resources.
        /// </summary>
        public static readonly Dictionary<string, string> ResourceMap = new Dictionary<string, string>
        {
            { "_for", "lbl.for.lowercase" },
            { "account", "lbl.account" },
            { "ask", "lbl.ask" },
            { "at", "lbl.at.lowercase" },
            { "bid", "lbl.bid" },
            { "buy", "lbl.buy" },
            { "calls", "lbl.calls.lowercase" },
            { "cfd", "lbl.cfd.uppercase" },
            { "click_one", "lbl.single.click.order" },
            { "click_one_verbose", "lbl.single.click.order" },
            { "click_two", "lbl.double.click.order" },
            { "click_two_verbose", "lbl.double.click.order" },
            { "confirmation", "lbl.confirmation.lowercase" },
            { "end_of_day", "ttip.order.end.of.day" },
            { "end_of_week", "ttip.order.good.to.week" },
            { "find", "lbl.find.titlecase" },
            { "finder", "lbl.symbol.search" },
            { "fx", "lbl.fx.uppercase" },
            { "fx_option", "lbl.fx.option.titlecase" },
            { "i_cancel", "ttip.order.good.until.cancel" },
            { "instrument", "lbl.instrument.titlecase" },
            { "interactive", "lbl.show.ticket.order" },
            { "limit", "lbl.limit.titlecase" },
            { "manage_risk", "lbl.manage.risk.titlecase" },
            { "managing", "lbl.managing.lowercase" },
            { "market", "lbl.market.titlecase" },
            { "mode", "lbl.mode.lowercase" },
            { "not_managing", "lbl.not.managing.lowercase" },
            { "notional_amount", "lbl.notional.amount.titlecase" },
            { "offer", "lbl.offer.titlecase" },
            { "order", "title.order" },
            { "order_type", "lbl.order.type.titlecase" },
            { "expiration_type", "lbl.expiration.type.titlecase" },
            { "deltahedge_type", "lbl.deltahedge.type.titlecase" },
            { "pricer", "pricer" },
            { "strategy_type", "lbl.strategy.type.titlecase" },
            { "value_date", "value_date" },
            { "quantity", "lbl.quantity.titlecase" },
            { "puts", "lbl.puts.lowercase" },
            { "quick_add", "lbl.quick.add.titlecase" },
            { "rate", "lbl.rate.titlecase" },
            { "sell", "lbl.sell" },
            { "side", "lbl.side.titlecase" },
            { "stop", "lbl.stop.titlecase" },
            { "strike", "lbl.strike.lowercase" },
            { "symbol", "lbl.symbol.titlecase" },
            { "time", "lbl.time" },
            { "type", "lbl.order.type.titlecase" },
            { "unit", "lbl.unit.titlecase" },
            { "unit_of", "lbl.unit.of.lowercase" },
            { "units", "lbl.units.titlecase" },
            { "until", "lbl.until.titlecase" },
            { "close", "menu.open.position.close" },
            { "cancel", "menu.open.position.cancel" },
            { "view_in_blotter", "lbl.view.in.blotter" },
            { "view_details", "lbl.view.details" },
            { "response_ok", "response.code.ok" },
            { "response_reject", "response.code.reject" },
            { "response_error", "response.code.error" },
            { "response_unknown", "response.code.unknown" },
            { "action_fail", "action.fail" },
            { "action_success", "action.success" },
            { "error_invalid_price", "error.invalid.price" },
            { "error_invalid_strike", "error.invalid.strike" },
            { "error_invalid_quantity", "error.invalid.quantity" },
            { "error_invalid_position_type", "error.invalid.position.type" },
            { "error_invalid_currency", "error.invalid.currency" },
            { "error_invalid_buy_put_indicator", "error.invalid.buy.put.indicator" },
            { "error_invalid_commission", "error.invalid.commission" },
            { "error_invalid_fee", "error.invalid.fee" },
            { "error_invalid_trader_type", "error.invalid.trader.type" },
            { "error_prices_failed", "error.prices.failed" },
            { "error_invalid_date", "error.invalid.date" },
            { "error_invalid_decimals", "error.invalid.decimals" },
            { "error_process_running", "error.process.running" },
            { "error_insufficient_funds", "error.insufficient.funds" },
            { "error_margin_deficit_discrepency", "error.margin.deficit.discrepency" },
            { "error_invalid_unit_trade", "error.invalid.unit.trade" },
            { "error_no_lp_configured", "error.no.lp.configured" },
            { "error_transaction_timeout", "error.transaction.timeout" },
            { "error_transaction_rejected_by_lp", "error.transaction.rejected.by.lp" },
            { "error_provider_not_connected", "error.provider.not.connected" },
            { "error_provider_unavailable", "error.provider.unavailable" },
            { "error_cannot_place_trades_on_multisite_account", "error.cannot.place.trades.on.multisite.account" },
            { "label_product", "lbl.product" },
            { "label_cash", "lbl.cash" },
            { "label_option", "lbl.order.option" },
            { "label_multileg", "lbl.order.multileg" },
            { "label_lots", "lbl.lots.titlecase" },
            { "label_request_at_symbol_titlecase", "lbl.requested.at.symbol" },
            { "label_place_a_contingent_if_filled", "lbl.place.a.contingent.order.if.filled" },
            { "label_market_rates_and_greeks", "lbl.market.rates.and.greeks" },
            { "label_cont_stop_requested_at", "lbl.contingent.stop.requested.at" },
            { "label_cont_limit_requested_at", "lbl.contingent.limit.requested.at" },
            { "label_one_cancels_other", "lbl.one.cancels.other" },
            { "label_commission_titlecase", "col.commission" },
            { "label_cost_titlecase", "col.cost" },
            { "label_call_titlecase", "lbl.call" },
            { "label_put_titlecase", "lbl.put" },
            { "label_expiry_titlecase", "lbl.expiry" },
            { "label_strike_titlecase", "lbl.strike" },
            { "label_receive_premium_titlecase", "lbl.receive.premium.titlecase" },
            { "label_pay_premium_titlecase", "lbl.pay.premium.titlecase" },
            { "label_breakeven_above_titlecase", "lbl.breakeven.above.titlecase" },
            { "label_breakeven_below_titlecase", "lbl.breakeven.below.titlecase" },
            { "label_receive_titlecase", "lbl.receive.titlecase" },
            { "label_pay_titlecase", "lbl.pay.titlecase" },
            { "greeks", "lbl.greek.data.titlecase" },
            { "delta", "col.delta" },
            { "gamma", "col.gamma" },
            { "theta", "col.theta" },
            { "vega", "col.vega" },
            { "vol_p", "col.volatility.percent" },
            { "qty_total", "col.qty.total" },
            { "days_to_expiry", "lbl.days.to.expiry.uppercase" },
            { "label_call_uppercase", "lbl.order.type.call" },
            { "label_put_uppercase", "lbl.order.type.put" },
            { "label_sell_uppercase", "lbl.order.sell" },
            { "label_buy_uppercase", "lbl.order.buy" },
            { "menu_show_chart", "menu.show.chart.titlecase" },
            { "menu_show_chart_ticks", "menu.show.chart.ticks.titlecase" },
            { "menu_show_chart_one_minute", "menu.show.chart.one.minute.titlecase" },
            { "menu_show_chart_two_minutes", "menu.show.chart.two.minutes.titlecase" },
            { "menu_show_chart_five_minutes", "menu.show.chart.five.minutes.titlecase" },
            { "menu_show_chart_fifteen_minutes", "menu.show.chart.fifteen.minutes.titlecase" },
            { "menu_show_chart_thirty_minutes", "menu.show.chart.thirty.minutes.titlecase" },
            { "menu_show_chart_sixty_minutes", "menu.show.chart.sixty.minutes.titlecase" },
            { "menu_show_chart_daily", "menu.show.chart.daily.titlecase" },
            { "menu_show_chart_monthly", "menu.show.chart.monthly.titlecase" },
            { "option_tooltip_date_format", "other.format.option.sheet.date.pattern" },
            { "label_breakeven_titlecase", "label.breakeven.titlecase" },
            { "label_volatility_titlecase", "label.volatility.titlecase" },
            { "label_above_the_money", "ttip.grid.option.above.the.money" },
            { "label_below_the_money", "ttip.grid.option.below.the.money" },
            { "label_all", "lbl.all" },
            { "label_view", "menu.grid.view" },
            { "label_options", "title.options" },
            { "label_in_the_money_by", "label.in.the.money.by.sentencecase" },
            { "label_out_of_the_money_by", "label.out.of.the.money.by.sentencecase" },
            { "label_resulting_cash_balance_titlecase", "lbl.resulting.cash.balance.titlecase" },
            { "label_additional_margin_required_titlecase", "lbl.additional.margin.required.titlecase" },
            { "label_resulting_margin_required_titlecase", "lbl.resulting.margin.required.titlecase" },
            { "label_resulting_margin_utilization_titlecase", "lbl.resulting.margin.utilization.titlecase" },
            { "label_vs", "lbl.vs" },
            { "label_commission_override", "lbl.commission.override" },
            { "label_no_bid", "lbl.no.bid" },
            { "label_no_offer", "lbl.no.offer" },
            { "label_greek_delta", "lbl.greek.delta" },
            { "label_greek_gamma", "lbl.greek.gamma" },
            { "label_greek_psi", "lbl.greek.psi" },
            { "label_greek_rho", "lbl.greek.rho" },
            { "label_greek_theta", "lbl.greek.theta" },
            { "label_greek_vega", "lbl.greek.vega" },
            { "label_leg_analytics", "lbl.order.leg.analytics" },
            { "label_fwd", "lbl.forward.abbr" },
            { "label_fwd_points", "lbl.forward.points" },
            { "label_vol", "lbl.volatility.abbr" },
            { "label_cost", "lbl.cost" },
            { "label_counter_qty", "lbl.counter.quantity" },
            { "label_dte", "lbl.dte" },
            { "label_atm", "lbl.at.the.money.abbr" },
            { "label_atm_pct_from", "lbl.at.the.money.percent.from" },
            { "label_prob_pct", "lbl.probability.percentage" },
            { "label_premium_date", "lbl.premium.date" },
            { "label_delivery_date", "lbl.delivery.date" },
            { "label_spot", "lbl.spot" },
            { "label_points", "lbl.points" },
            { "label_option_type", "lbl.option.type" },
            { "label_cancel_rfs", "lbl.order.cancel.rfs.uppercase" },
            { "label_rfs", "lbl.order.rfs.uppercase" },
            { "label_vwap_on", "lbl.order.vwap.on.uppercase" },
            { "label_vwap_off", "lbl.order.vwap.off.uppercase" },
        };

        /// <summary>
        /// Every reader gets this same object. A Culture or PTStrings assignment made through it
        /// therefore changes the text seen by all bindings.
        /// </summary>
        public static Strings Instance => instance;

        /// <summary>
        /// Built by the static initializer with the default constructor. The constructor reads
        /// nothing, so it does not matter whether ResourceMap is initialized before or after it.
        /// </summary>
        private static Strings instance = new Strings();
        
        /// <summary>
        /// Raised by updateStrings once per public property name. The Culture setter raises it once
        /// more for "Culture". No other member raises it.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Builds the text in up to four steps and stops at the first non-null result. Whatever the
        /// content, a non-null value ends the search. The resourceCulture parameter hides the field
        /// of the same name, so outside callers can choose the culture for the embedded-resource
        /// step. For a non-null key the result is never null, because the last step always yields a
        /// value. A null key gets through the caught steps and throws NullReferenceException at the
        /// final Replace.
        /// </summary>
        public string GetString(string key, CultureInfo resourceCulture)
        {
            // Null means "not found yet". Each later step runs only while it is still null.
            string retVal = null;

            // Read once into a local, so the null test and both table lookups use the same table
            // even if PTStrings is reassigned during the call.
            PTStrings ptStrings = this.PTStrings;

            // When no table is assigned, both table steps are skipped and the search starts at the
            // embedded resources.
            if (ptStrings != null)
            {
                // Any exception from the mapped lookup is swallowed and treated as not found. A
                // bad or missing entry then falls through to the raw-key step instead of failing
                // the property getter.
                try
                {
                    // Only keys present in ResourceMap use this step. For example, "ask" is
                    // requested from the table as "lbl.ask". A null mapped value skips straight to
                    // the raw-key step rather than passing null to GetValue.
                    if (ResourceMap.ContainsKey(key) && ResourceMap[key] != null)
                    {
                        retVal = ptStrings.GetValue(ResourceMap[key]);
                    }
                }
                catch (Exception)
                {
                    // property doesn't exist
                }

                // Runs when the key has no map entry or the mapped lookup gave nothing. This is
                // the only table step that can serve EOD, GTC and GTW, because those properties
                // pass dotted entry names such as "lbl.order.end.of.day" directly.
                if (retVal == null)
                {
                    try
                    {
                        // A mapped key whose mapped entry failed is also tried here under its
                        // short name. A table can therefore satisfy "ask" either as "lbl.ask" or
                        // as "ask". Exceptions are again treated as not found.
                        retVal = ptStrings.GetValue(key);
                    }
                    catch (Exception)
                    {
                        // property doesn't exist
                    }
                }
            }

            // Reached when PTStrings is null, or when the table had no entry under either name.
            if (retVal == null)
            {
                try
                {
                    // Uses the raw key, not the ResourceMap name, against the embedded resources.
                    // ResourceManager.GetString returns null for a missing name. It throws when no
                    // resource set can be found for the culture chain. Both outcomes fall through
                    // to the last step.
                    retVal = ResourceManager.GetString(key, resourceCulture);
                }
                catch (Exception)
                {
                    // property doesn't exist
                }
            }

            // Nothing matched in any source, so the key itself becomes the displayed text.
            if (retVal == null)
            {
                // For example, "error_invalid_price" becomes "error invalid price", and "_for"
                // becomes " for" with a leading space. Dotted keys such as
                // "lbl.order.good.to.week" contain no underscores and come back unchanged.
                retVal = key.Replace('_', ' ');
            }

            return retVal;
        }

        /// <summary>
        /// When non-null, this table is consulted before the embedded resources on every lookup.
        /// </summary>
        private PTStrings ptStrings;

        /// <summary>
        /// Assigning any value, including null or the same table again, announces every property so
        /// that bound text re-reads. Assigning null sends all later lookups straight to the
        /// embedded resources.
        /// </summary>
        public PTStrings PTStrings
        {
            set
            {
                this.ptStrings = value;
                // Runs after the field is stored, so handlers that read properties inside
                // PropertyChanged already see the new table.
                this.updateStrings();
            }
            get
            {
                return this.ptStrings;
            }
        }

        /// <summary>
        /// Created on first access and reused afterwards. The base name must match the full name of
        /// the embedded resource in this assembly. If it does not, every call to GetString here
        /// throws, the exception is caught, and the text falls back to the underscore-replaced key.
        /// </summary>
        public System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    // Resolves resources from the assembly that defines Strings, whichever
                    // assembly happens to call it.
                    System.Resources.ResourceManager temp =
                        new System.Resources.ResourceManager("PTPresentation.Resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }

                return resourceMan;
            }
        }

        /// <summary>
        /// Setting this announces every public property through updateStrings, which already
        /// includes "Culture". It then raises "Culture" a second time, so a listener filtering on
        /// that name sees it twice per assignment.
        /// </summary>
        public global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                // Stored before any notification, so handlers reading properties already get text
                // for the new culture.
                resourceCulture = value;
                updateStrings();
                if (PropertyChanged != null)
                {
                    this.PropertyChanged(this, new PropertyChangedEventArgs("Culture"));
                }
            }
        }

        /// <summary>
        /// Uses reflection to find every public property of Strings and raises PropertyChanged for
        /// each one. This includes the static Instance and the non-text properties Culture,
        /// PTStrings and ResourceManager. A newly added text property is covered automatically,
        /// with no list to keep in step. GetString and GetOptionToolTipDateFormat are methods, not
        /// properties, so nothing announces their results; callers must call them again after a
        /// change.
        /// </summary>
        private void updateStrings()
        {
            // With no subscribers, the reflection scan is skipped entirely.
            if (PropertyChanged != null)
            {
                // GetProperties() without binding flags returns public instance and static
                // properties only, so nothing private is ever announced.
                foreach (System.Reflection.PropertyInfo info in typeof(Strings).GetProperties())
                {
                    this.PropertyChanged(this, new PropertyChangedEventArgs(info.Name));
                }
            }
        }

        /// <summary>
        /// The leading underscore lets the identifier spell "for". With no table or resource entry,
        /// the fallback turns "_for" into " for", leading space included.
        /// </summary>
        public string _for
        {
            get { return GetString("_for", resourceCulture); }
        }

        public string account
        {
            get { return GetString("account", resourceCulture); }
        }

        /// <summary>
        /// The result is whatever text the lookup chain finds, or "option tooltip date format" if
        /// nothing matches. Nothing here checks that the text is a usable date pattern. Because
        /// this is a method, callers holding the result must fetch it again after Culture or
        /// PTStrings changes.
        /// </summary>
        public string GetOptionToolTipDateFormat()
        {
            return GetString("option_tooltip_date_format", resourceCulture);
        }

        public string ask
        {
            get { return GetString("ask", resourceCulture); }
        }

        public string at
        {
            get { return GetString("at", resourceCulture); }
        }

        public string bid
        {
            get { return GetString("bid", resourceCulture); }
        }

        public string buy
        {
            get { return GetString("buy", resourceCulture); }
        }

        public string calls
        {
            get { return GetString("calls", resourceCulture); }
        }

        public string cfd
        {
            get { return GetString("cfd", resourceCulture); }
        }

        public string click_one
        {
            get { return GetString("click_one", resourceCulture); }
        }

        public string click_one_verbose
        {
            get { return GetString("click_one_verbose", resourceCulture); }
        }

        public string click_two
        {
            get { return GetString("click_two", resourceCulture); }
        }

        public string click_two_verbose
        {
            get { return GetString("click_two_verbose", resourceCulture); }
        }

        public string confirmation
        {
            get { return GetString("confirmation", resourceCulture); }
        }

        /// <summary>
        /// EOD, GTC and GTW pass entry names rather than ResourceMap keys, so they skip the mapped
        /// step. They are tried raw in PTStrings and in the resources. They are separate from
        /// end_of_day, end_of_week and i_cancel, which reach other entries through ResourceMap.
        /// </summary>
        public string EOD
        {
            get { return GetString("lbl.order.end.of.day", resourceCulture); }
        }

        public string GTC
        {
            get { return GetString("lbl.order.good.until.cancel", resourceCulture); }
        }

        public string GTW
        {
            get { return GetString("lbl.order.good.to.week", resourceCulture); }
        }

        public string end_of_day
        {
            get { return GetString("end_of_day", resourceCulture); }
        }

        public string end_of_week
        {
            get { return GetString("end_of_week", resourceCulture); }
        }

        public string find
        {
            get { return GetString("find", resourceCulture); }
        }

        public string finder
        {
            get { return GetString("finder", resourceCulture); }
        }

        public string fx
        {
            get { return GetString("fx", resourceCulture); }
        }

        public string fx_option
        {
            get { return GetString("fx_option", resourceCulture); }
        }

        public string i_cancel
        {
            get { return GetString("i_cancel", resourceCulture); }
        }

        public string instrument
        {
            get { return GetString("instrument", resourceCulture); }
        }

        public string interactive
        {
            get { return GetString("interactive", resourceCulture); }
        }

        public string limit
        {
            get { return GetString("limit", resourceCulture); }
        }

        /// <summary>
        /// Built from two separate lookups joined with spaced parentheses. Traced with no table and
        /// no resource entries: "manage risk" + " ( " + "managing" + " )" gives "manage risk (
        /// managing )". As a property, it is re-announced by updateStrings whenever its parts can
        /// change.
        /// </summary>
        public string manage_risk_managing
        {
            get { return manage_risk + " ( " + managing + " )"; }
        }

        /// <summary>
        /// Same shape as manage_risk_managing, but using not_managing. The fallback result is
        /// "manage risk ( not managing )".
        /// </summary>
        public string manage_risk_not_managing
        {
            get { return manage_risk + " ( " + not_managing + " )"; }
        }

        public string manage_risk
        {
            get { return GetString("manage_risk", resourceCulture); }
        }

        public string managing
        {
            get { return GetString("managing", resourceCulture); }
        }

        public string market
        {
            get { return GetString("market", resourceCulture); }
        }

        public string mode
        {
            get { return GetString("mode", resourceCulture); }
        }

        public string not_managing
        {
            get { return GetString("not_managing", resourceCulture); }
        }

        public string notional_amount
        {
            get { return GetString("notional_amount", resourceCulture); }
        }

        public string offer
        {
            get { return GetString("offer", resourceCulture); }
        }

        public string order
        {
            get { return GetString("order", resourceCulture); }
        }

        public string order_type
        {
            get { return GetString("order_type", resourceCulture); }
        }

        public string expiration_type
        {
            get { return GetString("expiration_type", resourceCulture); }
        }

        public string deltahedge_type
        {
            get { return GetString("deltahedge_type", resourceCulture); }
        }

        /// <summary>
        /// The mapped name equals the key, so when the entry is absent the table is asked for
        /// "pricer" twice, once in each table step, before the resources are tried.
        /// </summary>
        public string pricer
        {
            get { return GetString("pricer", resourceCulture); }
        }

        public string strategy_type
        {
            get { return GetString("strategy_type", resourceCulture); }
        }

        public string value_date
        {
            get { return GetString("value_date", resourceCulture); } 
        }

        public string quantity
        {
            get { return GetString("quantity", resourceCulture); }
        }

        public string puts
        {
            get { return GetString("puts", resourceCulture); }
        }

        public string quick_add
        {
            get { return GetString("quick_add", resourceCulture); }
        }

        public string rate
        {
            get { return GetString("rate", resourceCulture); }
        }

        public string sell
        {
            get { return GetString("sell", resourceCulture); }
        }

        public string side
        {
            get { return GetString("side", resourceCulture); }
        }

        public string stop
        {
            get { return GetString("stop", resourceCulture); }
        }

        public string strike
        {
            get { return GetString("strike", resourceCulture); }
        }

        public string symbol
        {
            get { return GetString("symbol", resourceCulture); }
        }

        public string time
        {
            get { return GetString("time", resourceCulture); }
        }

        /// <summary>
        /// ResourceMap sends "type" to the same entry as "order_type", so type and order_type
        /// always show identical text.
        /// </summary>
        public string type
        {
            get { return GetString("type", resourceCulture); }
        }

        public string unit
        {
            get { return GetString("unit", resourceCulture); }
        }

        public string unit_of
        {
            get { return GetString("unit_of", resourceCulture); }
        }

        public string units
        {
            get { return GetString("units", resourceCulture); }
        }

        public string until
        {
            get { return GetString("until", resourceCulture); }
        }

        /// <summary>
        /// close and cancel map to entries under menu.open.position, so their text comes from those
        /// entries and not from a general close or cancel label.
        /// </summary>
        public string close
        {
            get { return GetString("close", resourceCulture); }
        }

        public string cancel
        {
            get { return GetString("cancel", resourceCulture); }
        }

        public string view_in_blotter
        {
            get { return GetString("view_in_blotter", resourceCulture); }
        }

        public string view_details
        {
            get { return GetString("view_details", resourceCulture); }
        }

        public string ResponseCodeOK
        {
            get { return GetString("response_ok", resourceCulture); }
        }

        public string ResponseCodeReject
        {
            get { return GetString("response_reject", resourceCulture); }
        }

        public string ResponseCodeError
        {
            get { return GetString("response_error", resourceCulture); }
        }

        public string ResponseCodeUnknown
        {
            get { return GetString("response_unknown", resourceCulture); }
        }

        public string ActionFail
        {
            get { return GetString("action_fail", resourceCulture); }
        }

        public string ActionSuccess
        {
            get { return GetString("action_success", resourceCulture); }
        }

        /// <summary>
        /// For this and the other Error* and ResponseCode* getters, the key string selects the
        /// entry, not the property name. Renaming the property leaves the text unchanged, while
        /// changing the key changes which entry is read.
        /// </summary>
        public string ErrorInvalidPrice
        {
            get { return GetString("error_invalid_price", resourceCulture); }
        }

        public string ErrorInvalidStrike
        {
            get { return GetString("error_invalid_strike", resourceCulture); }
        }

        public string ErrorInvalidQuantity
        {
            get { return GetString("error_invalid_quantity", resourceCulture); }
        }

        public string ErrorInvalidPositionType
        {
            get { return GetString("error_invalid_position_type", resourceCulture); }
        }

        public string ErrorInvalidCurrency
        {
            get { return GetString("error_invalid_currency", resourceCulture); }
        }

        public string ErrorInvalidBuyPutIndicator
        {
            get { return GetString("error_invalid_buy_put_indicator", resourceCulture); }
        }

        public string ErrorInvalidCommission
        {
            get { return GetString("error_invalid_commission", resourceCulture); }
        }

        public string ErrorInvalidFee
        {
            get { return GetString("error_invalid_fee", resourceCulture); }
        }

        public string ErrorInvalidTraderType
        {
            get { return GetString("error_invalid_trader_type", resourceCulture); }
        }

        public string ErrorPricesFailed
        {
            get { return GetString("error_prices_failed", resourceCulture); }
        }

        public string ErrorInvalidDate
        {
            get { return GetString("error_invalid_date", resourceCulture); }
        }

        public string ErrorInvalidDecimals
        {
            get { return GetString("error_invalid_decimals", resourceCulture); }
        }

        public string ErrorProcessRunning
        {
            get { return GetString("error_process_running", resourceCulture); }
        }

        public string ErrorInsufficientFunds
        {
            get { return GetString("error_insufficient_funds", resourceCulture); }
        }

        public string ErrorMarginDeficitDiscrepency
        {
            get { return GetString("error_margin_deficit_discrepency", resourceCulture); }
        }

        public string ErrorInvalidUnitTrade
        {
            get { return GetString("error_invalid_unit_trade", resourceCulture); }
        }

        public string ErrorNoLPConfigured
        {
            get { return GetString("error_no_lp_configured", resourceCulture); }
        }

        public string ErrorTransactionTimeout
        {
            get { return GetString("error_transaction_timeout", resourceCulture); }
        }

        public string ErrorTransactionRejectedByLP
        {
            get { return GetString("error_transaction_rejected_by_lp", resourceCulture); }
        }

        public string ErrorProviderNotConnected
        {
            get { return GetString("error_provider_not_connected", resourceCulture); }
        }

        public string ErrorProviderUnavailable
        {
            get { return GetString("error_provider_unavailable", resourceCulture); }
        }

        public string ErrorCannotPlaceTradesOnMultisiteAccount
        {
            get { return GetString("error_cannot_place_trades_on_multisite_account", resourceCulture); }
        }

        public string Product
        {
            get { return GetString("label_product", resourceCulture); }
        }

        public string Cash
        {
            get { return GetString("label_cash", resourceCulture); }
        }

        public string Option
        {
            get { return GetString("label_option", resourceCulture); }
        }

        public string Multileg
        {
            get { return GetString("label_multileg", resourceCulture); }
        }

        public string Lots
        {
            get { return GetString("label_lots", resourceCulture); }
        }

        public string RequestAtSymbol
        {
            get { return GetString("label_request_at_symbol_titlecase", resourceCulture); }
        }

        public string PlaceAContingentIfFilled
        {
            get { return GetString("label_place_a_contingent_if_filled", resourceCulture); }
        }

        public string MarketRatesAndGreeks
        {
            get { return GetString("label_market_rates_and_greeks", resourceCulture); }
        }

        public string ContingentStopRequestedAt
        {
            get { return GetString("label_cont_stop_requested_at", resourceCulture); }
        }

        public string ContingentLimitRequestedAt
        {
            get { return GetString("label_cont_limit_requested_at", resourceCulture); }
        }

        public string OneCancelsOther
        {
            get { return GetString("label_one_cancels_other", resourceCulture); }
        }

        public string Commission
        {
            get { return GetString("label_commission_titlecase", resourceCulture); }
        }

        public string Cost
        {
            get { return GetString("label_cost_titlecase", resourceCulture); }
        }

        public string Call
        {
            get { return GetString("label_call_titlecase", resourceCulture); }
        }

        public string Put
        {
            get { return GetString("label_put_titlecase", resourceCulture); }
        }

        public string Expiry
        {
            get { return GetString("label_expiry_titlecase", resourceCulture); }
        }

        public string Strike
        {
            get { return GetString("label_strike_titlecase", resourceCulture); }
        }

        public string ReceivePremium
        {
            get { return GetString("label_receive_premium_titlecase", resourceCulture); }
        }

        public string PayPremium
        {
            get { return GetString("label_pay_premium_titlecase", resourceCulture); }
        }

        public string BreakevenAbove
        {
            get { return GetString("label_breakeven_above_titlecase", resourceCulture); }
        }

        public string BreakevenBelow
        {
            get { return GetString("label_breakeven_below_titlecase", resourceCulture); }
        }

        public string Receive
        {
            get { return GetString("label_receive_titlecase", resourceCulture); }
        }

        public string Pay
        {
            get { return GetString("label_pay_titlecase", resourceCulture); }
        }

        public string GreekDataTitle
        {
            get { return GetString("greeks", resourceCulture); }
        }

        public string Delta
        {
            get { return GetString("delta", resourceCulture); }
        }

        /// <summary>
        /// "delta_symbol" has no ResourceMap entry. It is tried only raw in PTStrings and the
        /// resources, and with neither it shows "delta symbol".
        /// </summary>
        public string DeltaSymbol
        {
            get { return GetString("delta_symbol", resourceCulture); }
        }

        public string Gamma
        {
            get { return GetString("gamma", resourceCulture); }
        }

        public string Theta
        {
            get { return GetString("theta", resourceCulture); }
        }

        public string Vega
        {
            get { return GetString("vega", resourceCulture); }
        }

        /// <summary>
        /// The key "vol_p" is mapped to a column-header entry. If nothing matches, the fallback
        /// text is "vol p".
        /// </summary>
        public string Vol
        {
            get { return GetString("vol_p", resourceCulture); }
        }

        public string QtyTotal
        {
            get { return GetString("qty_total", resourceCulture); }
        }

        public string DaysToExpiry
        {
            get { return GetString("days_to_expiry", resourceCulture); }
        }

        /// <summary>
        /// CALL, PUT, SELL and BUY read different entries from Call, Put, sell and buy. Letter case
        /// comes entirely from the entry text; nothing here changes case.
        /// </summary>
        public string CALL
        {
            get { return GetString("label_call_uppercase", resourceCulture); }
        }

        public string PUT
        {
            get { return GetString("label_put_uppercase", resourceCulture); }
        }

        public string SELL
        {
            get { return GetString("label_sell_uppercase", resourceCulture); }
        }

        public string BUY
        {
            get { return GetString("label_buy_uppercase", resourceCulture); }
        }

        public string ShowChart
        {
            get { return GetString("menu_show_chart", resourceCulture); }
        }

        public string Ticks
        {
            get { return GetString("menu_show_chart_ticks", resourceCulture); }
        }

        public string OneMinute
        {
            get { return GetString("menu_show_chart_one_minute", resourceCulture); }
        }

        public string TwoMinutes
        {
            get { return GetString("menu_show_chart_two_minutes", resourceCulture); }
        }

        public string FiveMinutes
        {
            get { return GetString("menu_show_chart_five_minutes", resourceCulture); }
        }

        public string FifteenMinutes
        {
            get { return GetString("menu_show_chart_fifteen_minutes", resourceCulture); }
        }

        public string ThirtyMinutes
        {
            get { return GetString("menu_show_chart_thirty_minutes", resourceCulture); }
        }

        public string SixtyMinutes
        {
            get { return GetString("menu_show_chart_sixty_minutes", resourceCulture); }
        }

        public string Daily
        {
            get { return GetString("menu_show_chart_daily", resourceCulture); }
        }

        public string Monthly
        {
            get { return GetString("menu_show_chart_monthly", resourceCulture); }
        }

        public string Breakeven
        {
            get { return GetString("label_breakeven_titlecase", resourceCulture); }
        }

        public string Volatility
        {
            get { return GetString("label_volatility_titlecase", resourceCulture); }
        }

        public string AboveTheMoney
        {
            get { return GetString("label_above_the_money", resourceCulture); }
        }

        public string BelowTheMoney
        {
            get { return GetString("label_below_the_money", resourceCulture); }
        }

        public string ResultingCashBalance
        {
            get { return GetString("label_resulting_cash_balance_titlecase", resourceCulture); }
        }

        public string AdditionalMarginRequired
        {
            get { return GetString("label_additional_margin_required_titlecase", resourceCulture); }
        }

        public string ResultingMarginRequired
        {
            get { return GetString("label_resulting_margin_required_titlecase", resourceCulture); }
        }

        public string ResultingMarginUtilization
        {
            get { return GetString("label_resulting_margin_utilization_titlecase", resourceCulture); }
        }

        public string All
        {
            get { return GetString("label_all", resourceCulture); }
        }

        /// <summary>
        /// This is the one getter that adds text after the lookup. The colon is appended for every
        /// culture. With no match anywhere, the result is "label view:".
        /// </summary>
        public string ViewColon
        {
            get { return $"{GetString("label_view", resourceCulture)}:"; }
        }

        public string Options
        {
            get { return GetString("label_options", resourceCulture); }
        }

        /// <summary>
        /// Returns only the looked-up label. No amount or number is formatted into it here.
        /// </summary>
        public string InTheMoneyBy
        {
            get { return GetString("label_in_the_money_by", resourceCulture); }
        }

        public string OutOfTheMoneyBy
        {
            get { return GetString("label_out_of_the_money_by", resourceCulture); }
        }

        public string vs
        {
            get { return GetString("label_vs", resourceCulture); }
        }

        public string CommissionOverride
        {
            get { return GetString("label_commission_override", resourceCulture); }
        }

        public string NoBid
        {
            get { return GetString("label_no_bid", resourceCulture); }
        }

        public string NoOffer
        {
            get { return GetString("label_no_offer", resourceCulture); }
        }

        public string GreekDelta
        {
            get { return GetString("label_greek_delta", resourceCulture); }
        }

        public string GreekGamma
        {
            get { return GetString("label_greek_gamma", resourceCulture); }
        }

        public string GreekPsi
        {
            get { return GetString("label_greek_psi", resourceCulture); }
        }

        public string GreekRho
        {
            get { return GetString("label_greek_rho", resourceCulture); }
        }

        public string GreekTheta
        {
            get { return GetString("label_greek_theta", resourceCulture); }
        }

        public string GreekVega
        {
            get { return GetString("label_greek_vega", resourceCulture); }
        }

        public string LegAnalytics
        {
            get { return GetString("label_leg_analytics", resourceCulture); }
        }

        public string ForwardAbbr
        {
            get { return GetString("label_fwd", resourceCulture); }
        }

        public string ForwardPoints
        {
            get { return GetString("label_fwd_points", resourceCulture); }
        }

        public string VolatilityAbbr
        {
            get { return GetString("label_vol", resourceCulture); }
        }

        /// <summary>
        /// CostLabel reads lbl.cost, while Cost reads col.cost through a different key. Changing
        /// either mapping leaves the other property untouched.
        /// </summary>
        public string CostLabel
        {
            get { return GetString("label_cost", resourceCulture); }
        }

        public string CounterQty
        {
            get { return GetString("label_counter_qty", resourceCulture); }
        }

        public string DTE
        {
            get { return GetString("label_dte", resourceCulture); }
        }

        public string ATM
        {
            get { return GetString("label_atm", resourceCulture); }
        }

        public string ATMPercentFrom
        {
            get { return GetString("label_atm_pct_from", resourceCulture); }
        }

        public string ProbabilityPct
        {
            get { return GetString("label_prob_pct", resourceCulture); }
        }

        public string PremiumDate
        {
            get { return GetString("label_premium_date", resourceCulture); }
        }

        public string DeliveryDate
        {
            get { return GetString("label_delivery_date", resourceCulture); }
        }

        public string Spot
        {
            get { return GetString("label_spot", resourceCulture); }
        }

        public string Points
        {
            get { return GetString("label_points", resourceCulture); }
        }

        public string OptionType
        {
            get { return GetString("label_option_type", resourceCulture); }
        }

        /// <summary>
        /// Rfs and CancelRfs, like VwapOn and VwapOff, are independent entries. Nothing in this
        /// class chooses between the two texts of a pair.
        /// </summary>
        public string Rfs
        {
            get { return GetString("label_rfs", resourceCulture); }
        }

        public string CancelRfs
        {
            get { return GetString("label_cancel_rfs", resourceCulture); }
        }

        public string VwapOff
        {
            get { return GetString("label_vwap_off", resourceCulture); }
        }

        /// <summary>
        /// Like every other text property, this one is announced by updateStrings without being
        /// listed anywhere, because it is found by reflection.
        /// </summary>
        public string VwapOn
        {
            get { return GetString("label_vwap_on", resourceCulture); }
        }
    }
}
