/*
 * Builds the explanatory guide shown for one option strategy. Setting Strategy picks a guide-data
 * class that matches the strategy type. It then turns that data's non-null sections into an
 * ordered list of titled blocks and raises a single "Strategy" change notification.
 * LanguageService must be assigned before Strategy, because both the guide-data constructors and
 * the block titles use it. ParentViewModel must be assigned before OnClosed is called.
 */
using System.Collections.Generic;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.View.Data;
using EvtaTro.Tools.StrategyOptimizer.View.Data.Guide;
using PropertyChangedEventArgs = System.ComponentModel.PropertyChangedEventArgs;
using PropertyChangedEventHandler = System.ComponentModel.PropertyChangedEventHandler;

namespace EvtaTro.Tools.StrategyOptimizer.View.ViewModel
{
    public class GuideViewModel : System.ComponentModel.INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// This is the only property name this class raises. Data and Blocks change together with
        /// it, so listeners should refresh all three on this one notification.
        /// </summary>
        public const string StrategyProperty = "Strategy";

        private StrategyData m_Strategy;
        private GuideData m_GuideData;
        private IList<GuideBlock> m_Blocks;

        private ILanguageService m_LanguageService;

        private StrategyOptimizerViewModel m_parentViewModel;

        public StrategyData Strategy
        {
            get { return m_Strategy; }
            set
            {
                m_Strategy = value;
                // The guide data is rebuilt before the blocks because CreateGuideBlocks reads
                // m_GuideData. Reversing these two lines would build blocks from the previous
                // strategy's data.
                m_GuideData = GetGuideDataDependingOnStrategy();
                m_Blocks = CreateGuideBlocks();
                // This is raised only after both derived fields are updated, so a listener that
                // reads Data or Blocks in its handler sees values for the new strategy.
                OnPropertyChanged(StrategyProperty);
            }
        }

        public GuideData Data => m_GuideData;

        public IList<GuideBlock> Blocks => m_Blocks;

        public ILanguageService LanguageService
        {
            get { return m_LanguageService; }
            set { m_LanguageService = value; }
        }

        public StrategyOptimizerViewModel ParentViewModel
        {
            get { return m_parentViewModel; }
            set { m_parentViewModel = value; }
        }

        /// <summary>
        /// Each call creates a new guide-data instance for the current strategy type and passes it
        /// the current language service. It returns null for any type not listed in the switch.
        /// </summary>
        private GuideData GetGuideDataDependingOnStrategy()
        {
            switch (m_Strategy.StrategyType)
            {
                case Model.Calculations.Strategies.StrategyType.LongCall:
                    return new LongCallGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.LongPut:
                    return new LongPutGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.LongCallSpread:
                    return new LongCallSpreadGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.LongPutSpread:
                    return new LongPutSpreadGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.LongCallCalendarSpread:
                    return new LongCallCalendarSpreadGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.LongPutCalendarSpread:
                    return new LongPutCalendarSpreadGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.LongStraddle:
                    return new LongStraddleGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.LongStrangle:
                    return new LongStrangleGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.ShortCallUnlimitedRisk:
                    return new ShortCallUnlimitedRiskGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.ShortPutUnlimitedRisk:
                    return new ShortPutUnlimitedRiskGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.ShortCallSpread:
                    return new ShortCallSpreadGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.ShortPutSpread:
                    return new ShortPutSpreadGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.ShortCallCalendarSpread:
                    return new ShortCallCalendarSpreadGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.ShortPutCalendarSpread:
                    return new ShortPutCalendarSpreadGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.ShortStraddle:
                    return new ShortStraddleGuideData(LanguageService);
                case Model.Calculations.Strategies.StrategyType.ShortStrangle:
                    return new ShortStrangleGuideData(LanguageService);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Adds one block per non-null section in a fixed order: view, implementation, upside,
        /// breakeven, downside, margin, then comment. Each title is looked up through the language
        /// service. For example, guide data that sets only StrategyView and Comment yields two
        /// blocks, in that order. Sections left null are skipped, not shown empty.
        /// </summary>
        private IList<GuideBlock> CreateGuideBlocks()
        {
            var blocks = new List<GuideBlock>();

            if (m_GuideData.StrategyView != null)
            {
                blocks.Add(new GuideBlock(LanguageService.GetString("label.strategy.view.titlecase"),
                                          m_GuideData.StrategyView));
            }
            if (m_GuideData.StrategyImplementation != null)
            {
                blocks.Add(new GuideBlock(LanguageService.GetString("label.strategy.implementation.titlecase"),
                                          m_GuideData.StrategyImplementation));
            }
            if (m_GuideData.UpsidePotential != null)
            {
                blocks.Add(new GuideBlock(LanguageService.GetString("label.upside.potential.titlecase"),
                                          m_GuideData.UpsidePotential));
            }
            if (m_GuideData.BreakevenPointAtExpiry != null)
            {
                blocks.Add(new GuideBlock(LanguageService.GetString("label.breakeven.point.at.expiry.titlecase"),
                                          m_GuideData.BreakevenPointAtExpiry));
            }
            if (m_GuideData.DownsideRisk != null)
            {
                blocks.Add(new GuideBlock(LanguageService.GetString("label.downside.risk.titlecase"),
                                          m_GuideData.DownsideRisk));
            }
            if (m_GuideData.Margin != null)
            {
                // The margin block takes its title from the "col.margin.deficit" key, not from a
                // "label…titlecase" key like the other blocks.
                blocks.Add(new GuideBlock(LanguageService.GetString("col.margin.deficit"), m_GuideData.Margin));
            }
            if (m_GuideData.Comment != null)
            {
                blocks.Add(new GuideBlock(LanguageService.GetString("label.comment.titlecase"), m_GuideData.Comment));
            }

            return blocks;
        }

        /// <summary>
        /// Does nothing when no handler is subscribed.
        /// </summary>
        protected void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Clears the parent's GuideChecked flag, so the parent's state shows the guide as no
        /// longer open.
        /// </summary>
        public void OnClosed()
        {
            ParentViewModel.GuideChecked = false;
        }
    }
}
