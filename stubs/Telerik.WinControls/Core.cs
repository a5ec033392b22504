// Stand-in for Telerik UI for WinForms (Telerik.WinControls): elements, primitives, layouts and localization that ProTrader calls.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls
{
    public enum GradientStyles { Solid, Linear }
    public enum ElementVisibility { Visible, Hidden, Collapsed }
    public enum BorderBoxStyle { FourBorders }

    public sealed class RadProperty
    {
        public RadProperty(string name) { Name = name; }
        public string Name { get; }
    }

    public class RadPropertyChangedEventArgs : EventArgs
    {
        public RadPropertyChangedEventArgs(RadProperty property, object oldValue, object newValue) { Property = property; OldValue = oldValue; NewValue = newValue; }
        public RadProperty Property { get; }
        public object OldValue { get; }
        public object NewValue { get; }
    }

    /// <summary>A node of the element tree: keeps what the code sets; nothing is drawn from it.</summary>
    public class RadElement : IDisposable
    {
        public List<RadElement> Children { get; } = new List<RadElement>();
        public string Class { get; set; }
        public string Name { get; set; }
        public object Tag { get; set; }
        public virtual string Text { get; set; }
        public ElementVisibility Visibility { get; set; }
        public Color ForeColor { get; set; }
        public Color BackColor { get; set; }
        public Font Font { get; set; }
        public Size Size { get; set; }
        public Padding Margin { get; set; }
        public bool AutoSize { get; set; } = true;
        public bool StretchHorizontally { get; set; }
        public bool StretchVertically { get; set; }
        public event EventHandler Click, MouseEnter, MouseLeave;

        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);

        /// <summary>Every element below this one (depth first) that is of the given type.</summary>
        public List<RadElement> GetChildrenByType(Type type)
        {
            var found = new List<RadElement>();
            foreach (var c in Children)
            {
                if (type.IsInstanceOfType(c)) found.Add(c);
                found.AddRange(c.GetChildrenByType(type));
            }
            return found;
        }

        protected virtual void OnPropertyChanged(RadPropertyChangedEventArgs e) { }
        internal void RaisePropertyChanged(RadProperty p, object oldValue, object newValue) => OnPropertyChanged(new RadPropertyChangedEventArgs(p, oldValue, newValue));
        public virtual void Dispose() { }
    }

    public class RadItem : RadElement
    {
        protected virtual Type ThemeEffectiveType => GetType();
    }

    public class RadControl : Control
    {
        /// <summary>
        /// Only kept; no theme is applied from it here, unlike Telerik, where ThemeName selects the
        /// theme the control paints with.
        /// </summary>
        public string ThemeName { get; set; }
        public string ThemeClassName { get; set; }
    }
}

namespace Telerik.WinControls.Primitives
{
    public class FillPrimitive : RadElement
    {
        public Color BackColor2 { get; set; }
        public Color BackColor3 { get; set; }
        public Color BackColor4 { get; set; }
        public GradientStyles GradientStyle { get; set; }
        public float GradientAngle { get; set; }
        public int NumberOfColors { get; set; }
        public float GradientPercentage { get; set; }
        public float GradientPercentage2 { get; set; }
    }

    public class TextPrimitive : RadElement { }
    public class BorderPrimitive : RadElement { }
}

namespace Telerik.WinControls.Layouts
{
    public class DockLayoutPanel : RadElement { }
    public class StackLayoutPanel : RadElement { }
}

namespace Telerik.WinControls.Localization
{
    /// <summary>
    /// For "ContextMenuCloseAllButThis", GetLocalizedString here gives "Close All But This",
    /// whereas Telerik's providers return stored strings for each id.
    /// </summary>
    public class LocalizationProvider<T> where T : LocalizationProvider<T>, new()
    {
        static T current;
        public static T CurrentProvider { get => current ?? (current = new T()); set => current = value; }

        /// <summary>Default text: the id without its "ContextMenu" prefix, split into words.</summary>
        public virtual string GetLocalizedString(string id) =>
            Regex.Replace(Regex.Replace(id ?? "", "^ContextMenu", ""), "(?<=[a-z])(?=[A-Z])", " ");
    }
}
