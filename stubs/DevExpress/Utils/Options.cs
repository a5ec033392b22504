// Stand-in for DevExpress.Utils.Controls and DevExpress.Utils.Serializing of the DevExpress WinForms library (not the vendor's code): option-set base and serialization marker.
using System;

namespace DevExpress.Utils.Controls
{
    public class BaseOptionChangedEventArgs : EventArgs
    {
        public BaseOptionChangedEventArgs(string name, object oldValue, object newValue) { Name = name; OldValue = oldValue; NewValue = newValue; }
        public string Name { get; }
        public object OldValue { get; }
        public object NewValue { get; }
    }

    /// <summary>Base of option sets: Assign copies from another set, OnChanged reports a change.</summary>
    public class BaseOptions
    {
        public event EventHandler<BaseOptionChangedEventArgs> Changed;
        public virtual void Assign(BaseOptions options) { }
        protected virtual void OnChanged(BaseOptionChangedEventArgs e) => Changed?.Invoke(this, e);
    }
}

namespace DevExpress.Utils.Serializing
{
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class XtraSerializablePropertyAttribute : Attribute { }
}
