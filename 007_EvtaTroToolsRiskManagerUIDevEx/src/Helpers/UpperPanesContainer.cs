/*
 * Keeps every registered UpperPane header in step with one RiskManagerViewModel. RegisterUpperPane
 * must run before Setup, because Setup only loads and subscribes the panes already in the list.
 * Setup fills each pane from the view model's header lists on the pane's own thread, then listens
 * to the view model's PropertyChanged and each pane's FilterChanged. A filter change in one pane
 * is mirrored into the other panes and passed to the view model through AsyncHelper, while view
 * model changes reload lists or enable and disable pane controls.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.RiskManager.UI.DevEx.Controls.UpperPane;
using EvtaTro.Tools.RiskManager.View.Data;
using EvtaTro.Tools.RiskManager.View.ViewModel;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Helpers
{
    public class UpperPanesContainer
    {
        private readonly IList<UpperPane> m_Panes = new List<UpperPane>();
        RiskManagerViewModel m_ViewModel;

        /// <summary>
        /// Pushes the current customer list and selection into every pane, using Invoke when the
        /// caller is not on the pane's thread so the control is only touched there; ReloadOffices
        /// and ReloadTenors follow the same pattern.
        /// </summary>
        void ReloadCustomers()
        {
            foreach (UpperPane pane in m_Panes)
            {
                if (pane.InvokeRequired)
                {
                    pane.Invoke((MethodInvoker)delegate { pane.LoadCustomers(m_ViewModel.HeaderCustomers, m_ViewModel.SelectedHeaderCustomer); });
                }
                else
                {
                    pane.LoadCustomers(m_ViewModel.HeaderCustomers, m_ViewModel.SelectedHeaderCustomer);
                }
            }
        }

        void ReloadOffices()
        {
            foreach (UpperPane pane in m_Panes)
            {
                if (pane.InvokeRequired)
                {
                    pane.Invoke((MethodInvoker)delegate { pane.LoadOffices(m_ViewModel.HeaderOffices, m_ViewModel.SelectedHeaderOffice); });
                }
                else
                {
                    pane.LoadOffices(m_ViewModel.HeaderOffices, m_ViewModel.SelectedHeaderOffice);
                }
            }
        }

        void ReloadTenors()
        {
            foreach (UpperPane pane in m_Panes)
            {
                if (pane.InvokeRequired)
                {
                    pane.Invoke((MethodInvoker)delegate { pane.LoadTenors(m_ViewModel.HeaderTenors, m_ViewModel.SelectedHeaderTenor); });
                }
                else
                {
                    pane.LoadTenors(m_ViewModel.HeaderTenors, m_ViewModel.SelectedHeaderTenor);
                }
            }
        }

        /// <summary>
        /// Runs OnViewModelPropertyChanged once per registered pane, each time on that pane's
        /// thread, and each run itself acts on all panes; with two panes a HeaderOffices change
        /// reloads every pane's offices twice.
        /// </summary>
        void m_ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            foreach (UpperPane pane in m_Panes)
            {
                if (pane.InvokeRequired)
                {
                    pane.Invoke(new OnPropertyChangedDelegate(OnViewModelPropertyChanged), new object[] { e.PropertyName });
                }
                else
                {
                    OnViewModelPropertyChanged(e.PropertyName);
                }
            }
        }

        /// <summary>
        /// Trades, instruments and risk data types go only to this pane, while the tenor, office
        /// and customer reloads walk every registered pane. Any exception is logged and ends the
        /// setup of this pane at the step that threw.
        /// </summary>
        void Setup(UpperPane upperPane, ILanguageService languageService)
        {
            try
            {
                upperPane.LoadTrades(m_ViewModel.HeaderTrades, m_ViewModel.SelectedHeaderTrade);
                upperPane.LoadInstruments(m_ViewModel.HeaderInstruments, m_ViewModel.SelectedHeaderInstrument);
                upperPane.LoadRiskDataTypes(m_ViewModel.HeaderRiskDataTypes, m_ViewModel.SelectedHeaderRiskDataType);
                ReloadTenors();
                ReloadOffices();
                ReloadCustomers();
                upperPane.LoadVolatility(m_ViewModel.HeaderVolatility);
                upperPane.LoadDate(m_ViewModel.HeaderDate);
                upperPane.SetLocalization(languageService);
            }
            catch (Exception exc)
            {
                LoggingService.Instance.Log(exc);
            }
        }

        /// <summary>
        /// The sender must be an UpperPane or the cast throws. Other panes are synchronized first,
        /// on the raising thread, then the view model update runs through AsyncHelper with
        /// OnUnhandledException as its error callback.
        /// </summary>
        private void pane_FilterChanged(object sender, FilterChangedEventArgs e)
        {
            SynchronizePanesWith((UpperPane) sender, e.Origin);
            new AsyncHelper(
                (MethodInvoker) delegate { m_ViewModel.OnHeaderFilterChanged(e.Filter, e.Origin); },
                OnUnhandledException)
            .Execute();
        }

        private static void OnUnhandledException(Exception ex)
        {
            ExceptionHelper.ProcessUnhandledException(ex);
            MessageBox.Show(ex.Message);
        }

        void SynchronizePanesWith(UpperPane upperPane, HeaderFilterComponent changedComponent)
        {
            foreach (UpperPane pane in m_Panes)
            {
                // The pane that raised the change already holds it, so it is skipped.
                if (pane != upperPane)
                {
                    pane.SynchronizeWith(upperPane, changedComponent);
                }
            }
        }

        public void RegisterUpperPane(UpperPane upperPane)
        {
            m_Panes.Add(upperPane);
        }

        /// <summary>
        /// Calling this again adds the handlers again, so each event then reaches its handler
        /// twice. Exceptions are logged, not rethrown; one thrown before the subscriptions leaves
        /// the panes loaded but not listening.
        /// </summary>
        public void Setup(RiskManagerViewModel viewModel, ILanguageService languageService)
        {
            try
            {
                m_ViewModel = viewModel;
                foreach (UpperPane pane in m_Panes)
                {
                    if (pane.InvokeRequired)
                    {
                        pane.Invoke(new Action<UpperPane, ILanguageService>(Setup),
                                    new object[] {pane, languageService});
                    }
                    else
                    {
                        Setup(pane, languageService);
                    }
                }

                m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;
                foreach (var pane in m_Panes)
                {
                    pane.FilterChanged += pane_FilterChanged;
                }
            }
            catch (Exception exc)
            {
                LoggingService.Instance.Log(exc);
            }
        }

        /// <summary>
        /// Runs directly on each pane with no Invoke, so call it from the thread that owns the
        /// panes; SetComboOfficesVisible is the same.
        /// </summary>
        public void SetComboCustomersVisible(bool visible)
        {
            foreach (var pane in m_Panes)
            {
                pane.SetComboCustomersVisible(visible);
            }
        }

        public void SetComboOfficesVisible(bool visible)
        {
            foreach (var pane in m_Panes)
            {
                pane.SetComboOfficesVisible(visible);
            }
        }

        private void EnablePaneControls(bool enable)
        {
            foreach (var pane in m_Panes)
            {
                pane.EnableControls(enable);
            }
        }

        /// <summary>
        /// Selection changes enable pane controls only when the selected office or customer is not
        /// the blank one; list changes reload that list in every pane. Any other property name is
        /// ignored.
        /// </summary>
        void OnViewModelPropertyChanged(string propertyName)
        {
            switch (propertyName)
            {
                case "SelectedHeaderOffice":
                    EnablePaneControls(!m_ViewModel.IsBlankOfficeSelected);
                    return;
                case "SelectedHeaderCustomer":
                    EnablePaneControls(!m_ViewModel.IsBlankCustomerSelected);
                    return;
                case "HeaderOffices":                    
                    ReloadOffices();
                    break;
                case "HeaderCustomers":                    
                    ReloadCustomers();
                    break;
                case "HeaderTenors":
                    ReloadTenors();
                    break;
            }
        }

        /// <summary>
        /// Matches OnViewModelPropertyChanged so it can be passed to Control.Invoke with the
        /// property name as its one argument.
        /// </summary>
        delegate void OnPropertyChangedDelegate(string propertyName);
    }
}
