// Stand-in for Microsoft's System.Windows.Interactivity (Expression Blend SDK): event triggers that run actions.
using System.Collections.ObjectModel;
using System.Reflection;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.microsoft.com/expression/2010/interactivity", "System.Windows.Interactivity")]

namespace System.Windows.Interactivity
{
    public abstract class TriggerAction : DependencyObject
    {
        protected DependencyObject AssociatedObject { get; private set; }

        public void Attach(DependencyObject dependencyObject)
        {
            AssociatedObject = dependencyObject;
            OnAttached();
        }

        protected virtual void OnAttached() { }

        protected abstract void Invoke(object parameter);

        internal void CallInvoke(object parameter) => Invoke(parameter);
    }

    public abstract class TriggerAction<T> : TriggerAction where T : DependencyObject
    {
        protected new T AssociatedObject => (T)base.AssociatedObject;
    }

    public class TriggerActionCollection : Collection<TriggerAction>
    {
        readonly TriggerBase owner;

        internal TriggerActionCollection(TriggerBase owner) { this.owner = owner; }

        protected override void InsertItem(int index, TriggerAction item)
        {
            base.InsertItem(index, item);
            if (owner.Target != null) item.Attach(owner.Target);
        }
    }

    public abstract class TriggerBase : DependencyObject
    {
        protected TriggerBase() { Actions = new TriggerActionCollection(this); }

        public TriggerActionCollection Actions { get; }

        internal DependencyObject Target;

        protected DependencyObject AssociatedObject => Target;

        public void Attach(DependencyObject dependencyObject)
        {
            Target = dependencyObject;
            foreach (var action in Actions) action.Attach(dependencyObject);
            OnAttached();
        }

        protected virtual void OnAttached() { }

        protected void InvokeActions(object parameter)
        {
            foreach (var action in Actions) action.CallInvoke(parameter);
        }
    }

    /// <summary>Runs its actions, with the event args, each time the associated object raises the named CLR event.</summary>
    public class EventTrigger : TriggerBase
    {
        /// <summary>
        /// EventName stays null here, so attaching fails in GetEvent; the Blend SDK trigger uses
        /// Loaded when no event name is given.
        /// </summary>
        public EventTrigger() { }

        public EventTrigger(string eventName) { EventName = eventName; }

        public string EventName { get; set; }

        protected override void OnAttached()
        {
            var eventInfo = AssociatedObject.GetType().GetEvent(EventName)
                ?? throw new ArgumentException($"{AssociatedObject.GetType().Name} has no event '{EventName}'.");
            var handler = GetType().GetMethod(nameof(OnEvent), BindingFlags.NonPublic | BindingFlags.Instance);
            eventInfo.AddEventHandler(AssociatedObject, Delegate.CreateDelegate(eventInfo.EventHandlerType, this, handler));
        }

        void OnEvent(object sender, EventArgs e) => InvokeActions(e);
    }

    public sealed class TriggerCollection : Collection<TriggerBase>
    {
        readonly DependencyObject owner;

        internal TriggerCollection(DependencyObject owner) { this.owner = owner; }

        /// <summary>
        /// Removing a trigger or action does not detach it here, so a removed EventTrigger keeps
        /// its handler; in the Blend SDK removal detaches it.
        /// </summary>
        protected override void InsertItem(int index, TriggerBase item)
        {
            base.InsertItem(index, item);
            item.Attach(owner);
        }
    }

    public static class Interaction
    {
        static readonly DependencyProperty TriggersProperty =
            DependencyProperty.RegisterAttached("ShadowTriggers", typeof(TriggerCollection), typeof(Interaction));

        public static TriggerCollection GetTriggers(DependencyObject obj)
        {
            var triggers = (TriggerCollection)obj.GetValue(TriggersProperty);
            if (triggers == null)
            {
                triggers = new TriggerCollection(obj);
                obj.SetValue(TriggersProperty, triggers);
            }
            return triggers;
        }
    }
}
