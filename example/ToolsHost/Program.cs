/*
 * Logs in, wires the prices remote into the shared application model and then runs one tool
 * control inside a form. Main does the setup in a fixed order: logger, message box and strings
 * first, then login, symbols and price subscriptions, and only then the service the tools use.
 * ToolForm picks the control by name in its constructor, but hands over the service and style only
 * once it is shown. It also handles the service's Execute event: it places the orders that come
 * with it and shows each result in a grid in a new window.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using BridgeTraderInterfaces;
using CybeBex.Strings;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Interfaces;
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Utils;
using FxBPricesInterfaces;
using Models.Application;

namespace ToolsHost
{
    /// <summary>
    /// Standalone launcher for one EvtaTro tool: logs in with the btAppPrefix/btLogin/btPassword settings and
    /// hosts the control named by the first argument or firstControlToLoad, as ProTrader's PTFormFXTools does.
    /// </summary>
    static class Program
    {
        /// <summary>
        /// One culture feeds both the resource strings and the language service, so labels and tool
        /// texts agree.
        /// </summary>
        const string Culture = "en-US";

        /// <summary>
        /// The Windows Forms main thread must run in a single-threaded apartment.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // Must run before any control is created, or those controls keep the old look.
            Application.EnableVisualStyles();
            ApplicationModel.CreateLogger("ToolsHost");
            ApplicationModel.CreateMsgBox(false);
            var strings = new PTStrings(Culture);
            ApplicationModel.ResourceStrings = strings;
            // With debug on, every logged line is echoed to standard error as well as to the log.
            if (ConfigurationHelper.GetValue<bool>(Constants.Config.debug))
            {
                LoggingService.Extended.NotifyAboutChanges = true;
                LoggingService.Extended.Logged += (s, e) => Console.Error.WriteLine(e.LogString);
            }

            var login = new EvtaTroTraderService(ConfigurationHelper.GetValue<string>(Constants.Config.btAppPrefix),
                ConfigurationHelper.GetValue<string>(Constants.Config.btLogin), ConfigurationHelper.GetValue<string>(Constants.Config.btPassword));
            login.Login();
            IFxBPricesRemote2 remote = login.GetPricesRemote();
            ApplicationModel.BridgeTraderInstance = login.BridgeTrader;
            // remote is passed by reference, so the subscription loop and the service below use
            // whatever value this call leaves in it.
            ApplicationModel.SetPricesRemote(ref remote);
            // The loop below reads SymbolsCompany with indices 1 through Count.
            ApplicationModel.InitializeSymbols();
            // Prices move only for subscribed symbols; ProTrader's price thread subscribes each company symbol.
            for (int i = 1; i <= ApplicationModel.SymbolsCompany.Count(); i++)
                remote.Subscribe(ApplicationModel.SymbolsCompany[i].Symbol);
            // The tools read the order builder, accounts and formats from the service, so they get one built as ProTrader builds it.
            var service = new EvtaTroTraderService(login.BridgeTrader, ref remote, ApplicationModel.SymbolsCompany, ApplicationModel.Logger,
                ApplicationModel.OrderBuilderInstance, ApplicationModel.AccountsManagerInstance, ApplicationModel.FinancialDataFormatsInstance);

            // A command-line argument wins over the configured name. For example,
            // "RiskManagerUserControl" opens a 1000 by 530 window, and an unknown name throws in
            // ToolForm's constructor before any window appears.
            string name = args.Length > 0 ? args[0] : ConfigurationHelper.GetValue<string>(Constants.Config.firstControlToLoad);
            // Blocks until the tool form is closed.
            Application.Run(new ToolForm(name, new LanguageService(strings, Culture), service,
                new StyleService(FilePathProviderFactory.GetStylesPathProvider().FilePath)));
        }
    }

    /// <summary>
    /// Holds one tool control for its whole life, with the service and style it receives when
    /// shown.
    /// </summary>
    class ToolForm : Form
    {
        readonly IEvtaTroToolsUserControl m_control;
        readonly IEvtaTroTraderService m_service;
        readonly IStyleService m_style;

        public ToolForm(string name, ILanguageService language, IEvtaTroTraderService service, IStyleService style)
        {
            m_service = service;
            m_style = style;
            // The string switch is exact and case-sensitive, and each tool sets its own client
            // size.
            switch (name)
            {
                case "OptionCalculatorUserControl":
                    m_control = new EvtaTro.Tools.OptionCalculator.UI.DevEx.OptionCalculatorUserControl(language);
                    ClientSize = new Size(845, 635);
                    break;
                case "MarginCalculatorUserControl":
                    m_control = new EvtaTro.Tools.MarginCalculator.UI.DevEx.MarginCalculatorUserControl(language);
                    ClientSize = new Size(690, 370);
                    break;
                case "VolatilityPricingModelUserControl":
                    m_control = new EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.VolatilityPricingModelUserControl(language);
                    ClientSize = new Size(810, 600);
                    break;
                case "RiskManagerUserControl":
                    m_control = new EvtaTro.Tools.RiskManager.UI.DevEx.RiskManagerUserControl(language);
                    ClientSize = new Size(1000, 530);
                    break;
                case "StrategyOptimizerUserControl":
                    m_control = new EvtaTro.Tools.StrategyOptimizer.UI.DevEx.StrategyOptimizerUserControl(language);
                    ClientSize = new Size(1080, 580);
                    break;
                default:
                    throw new ArgumentException("Unknown tool: " + name + " (OptionCalculatorUserControl, MarginCalculatorUserControl, " +
                        "VolatilityPricingModelUserControl, RiskManagerUserControl, StrategyOptimizerUserControl)");
            }
            // The title comes from the control itself, so it can only be set after the switch has
            // created it.
            Text = m_control.MenuCommandText;
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // The handler is attached before the control receives the service.
            m_service.Execute += ExecuteHandler;
            m_control.EvtaTroTraderService = m_service;
            m_control.StyleService = m_style;
            m_control.HideContents();
            // The tool stays hidden from HideContents until it raises Loaded; the handler casts
            // the sender back to the tool interface to show it.
            m_control.Loaded += (s, a) => ((IEvtaTroToolsUserControl)s).ShowContents();
            var control = (Control)m_control;
            control.Dock = DockStyle.Fill;
            Controls.Add(control);
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Runs before the FormClosing event reaches subscribers, so the tool is told even if a
            // handler then cancels the close.
            m_control.OnBeforeClose();
            base.OnFormClosing(e);
        }

        /// <summary>Places the orders the tool's Execute hands over and lists each with its result.</summary>
        void ExecuteHandler(object sender, EventArgs e)
        {
            // Execute may arrive off the UI thread. The handler re-invokes itself on the form's
            // thread with the same arguments and returns, because the grid and window must be
            // built there.
            if (InvokeRequired)
            {
                Invoke(new EventHandler(ExecuteHandler), sender, e);
                return;
            }
            var grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, RowHeadersVisible = false,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells };
            var strings = ApplicationModel.ResourceStrings;
            // Each key is both the column name and the resource key for its localized header.
            foreach (var key in new[] { "col.product", "col.buy.or.sell", "col.quantity", "col.option.type", "col.strike", "col.expiry", "col.order.number", "col.price", "col.status" })
                grid.Columns.Add(key, strings.GetValue(key));
            // If Execute throws, orders still holds the sender's list, and every row without a
            // result shows this message as its status.
            string error = null;
            var orders = (IOrders)sender;
            try
            {
                orders = m_service.BridgeTrader.Execute(orders);
            }
            catch (Exception ex)
            {
                error = ex.Message;
            }
            // Orders that are not open orders leave symbol, side and quantity blank, and
            // non-options leave type, strike and expiry blank.
            foreach (IOrder order in orders)
            {
                var open = order as IOrderOpen;
                var option = order as IOrderOpenOption;
                var result = order.ExecutionResult;
                // A price is shown only for a successful result. The status joins the text and any
                // exception message, so "X" with message "Y" gives "X - Y". Strike and price use
                // G10, so 1.2345 prints as "1.2345".
                grid.Rows.Add(open?.Symbol, open == null ? null : strings.GetValue(open.BuyIndicator == BridgeTraderBuyIndicator.Buy ? "lbl.buy" : "lbl.sell"), open?.Quantity,
                    option == null ? null : strings.GetValue(option.OptionType == BridgeTraderOptionType.Put ? "lbl.put" : "lbl.call"), option?.Strike.ToString("G10"), option?.ExpireDate.ToShortDateString(),
                    result?.TransactionNumber, result != null && result.Success ? result.SettledPrice.ToString("G10") : null,
                    result == null ? error : result.ActivitySuccessText + (string.IsNullOrEmpty(result.ExceptionMessage) ? "" : " - " + result.ExceptionMessage));
            }
            // Each Execute opens a new modeless summary window owned by the tool form, so it stays
            // above that form and closes with it.
            var form = new Form { Text = strings.GetValue("title.multiple.order.summary"), ClientSize = new Size(700, 220), Owner = this, StartPosition = FormStartPosition.CenterScreen };
            form.Controls.Add(grid);
            form.Show();
        }
    }
}
