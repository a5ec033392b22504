/*
 * Supplies a XAML Style that derives from BasedOn and then takes on the setters and triggers of
 * MergeStyle and of MergeStyle's whole BasedOn chain.
 */
#region Using

using System.Windows;
using System.Windows.Markup;

#endregion

namespace PTPresentation.Util
{
    [MarkupExtensionReturnType(typeof(Style))]
    public class MergedStylesExtension : MarkupExtension
    {
        public Style BasedOn { get; set; }

        public Style MergeStyle { get; set; }


        public override object ProvideValue(System.IServiceProvider serviceProvider)
        {
            // Without MergeStyle, BasedOn is returned as is; otherwise BasedOn must be set,
            // because its TargetType is read.
            if (this.MergeStyle == null)
                return this.BasedOn;

            var style = new Style(this.BasedOn.TargetType, this.BasedOn);

            MergeWithStyle(style, MergeStyle);
            return style;
        }

        private static void MergeWithStyle(Style style, Style mergeStyle)
        {
            // Recursing first appends the deepest ancestor's setters and triggers, then each level
            // down to mergeStyle's own.
            if (mergeStyle.BasedOn != null)
                MergeWithStyle(style, mergeStyle.BasedOn);

            foreach (SetterBase setter in mergeStyle.Setters)
                style.Setters.Add(setter);

            foreach (TriggerBase trigger in mergeStyle.Triggers)
                style.Triggers.Add(trigger);
        }

    }
}
