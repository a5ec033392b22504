using System;
using System.Windows;
using System.Windows.Controls;
using PTPresentation.Controls;
using PTPresentation.ViewModels;

namespace PTPresentation.Templates
{
    /// <summary>
    /// This class selects a template for a given plugin control.
    /// The plugin can expose a method "ToString()" which will
    /// provide the name of a template which should be used for display.
    /// The template name must be a concatenation of the plugin name with
    /// the value of DefaultTemplate.
    /// </summary>
    public class PluginTemplateSelector : DataTemplateSelector
    {
        /// <summary>
        /// Suffix joined to the plugin name to form the resource key. It is also the key of the
        /// fallback template.
        /// </summary>
        public string DefaultTemplate { get; set; }
        public Func<object, string> ToName { get; set; }

        /// <summary>
        /// SelectTemplate takes the value of the item wrapped by ContentPresenter.
        /// If ToName was not set to anything then the plugin's ToString() method
        /// is expected to return a name which can used to find an appropriate template.
        /// If no template can be found then the method attempts to retrieve a default template.
        /// It may return null if neither the plugin template nor default template is found.
        /// </summary>
        public override DataTemplate SelectTemplate(Object item, DependencyObject container)
        {
            DataTemplate template = null;
            FrameworkElement el = container as FrameworkElement;

            // Read once, so that a change to ToName during selection cannot mix two name sources.
            Func<object,string> toName = ToName;
            string name = toName != null? toName(item) : ToPluginName(item);
            // A null DefaultTemplate counts as empty. For example, the name "Abc" with
            // DefaultTemplate "QuoteDataTemplate" looks up "AbcQuoteDataTemplate".
            string defaultName = DefaultTemplate == null?"":DefaultTemplate;
            string templateName = name + defaultName;
            // TryFindResource returns null rather than throwing when no resource has the key. The
            // cast also gives null when the resource found is not a DataTemplate.
            template = el.TryFindResource(templateName) as DataTemplate;
            if (template == null)
            {
                // find the template provided in the XAML
                template = el.TryFindResource(this.DefaultTemplate) as DataTemplate;
            }
            return template;

        }

        private String ToPluginName(object item)
        {
            // A null item yields an empty name, so the lookup key is DefaultTemplate alone.
            return item == null? "": item.ToString();
        }

    }
}
