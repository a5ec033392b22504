/*
 * Chooses a quote template by instrument type: the base selector looks up that type name followed
 * by QuoteDataTemplate, then QuoteDataTemplate alone.
 */
using System.Windows;
using System.Windows.Controls;
using PTPresentation.ViewModels;

namespace PTPresentation.Templates
{
    class QuoteDataTemplateSelector : PluginTemplateSelector
    {
        public QuoteDataTemplateSelector()
        {
            DefaultTemplate = "QuoteDataTemplate";
            ToName = this.ToPluginName;
        }

        protected string ToPluginName(object item)
        {
            return  (item as IQuoteViewModel).QuoteRequest.Instrument.InstrumentType.ToString();
        }
    }
}
