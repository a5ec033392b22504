/*
 * Drag-and-drop support that moves model objects between WPF ItemsControls. ModelDataProvider is
 * the drag source: it checks the pointer location and container type, stores the source container
 * and objects, and turns the dragged object into a model through a supplied delegate.
 * ModelDataConsumer, as drop target, takes that provider from the drag data, removes the model
 * from its source container and inserts it before the element dropped on, or at the end.
 * ModelToListBoxItem instead finds the list box index under the pointer and hands the model and
 * index to a callback.
 */
#region Using

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

using EvtaTro.ProTrader.Model.Interfaces;

using Models.Application;

using Models;

using PTPresentation.Util.DragAndDrop;

#endregion

namespace PTPresentation.Util
{
    /// <summary>Create Drag/Drop DataProvider Target</summary>
    /// <typeparam name="TContainer">drag set Container Type</typeparam>
    /// <typeparam name="TModel">Model</typeparam>
    public class ModelDataProvider<TContainer, TModel> : DataProviderBase<TContainer, TModel>
        where TContainer : ItemsControl
    {
        /// <summary>
        /// Turns a dragged object into the model; the result can be null, which makes the object
        /// unsupported.
        /// </summary>
        private Func<object, TModel> ToModel;
        /// <summary>
        /// Decides from the pointer position whether a drag may start there.
        /// </summary>
        private Func<System.Windows.Point, bool> IsValidLocation;

        /// <summary>
        /// The model type's name is passed to the base; consumers of this file pass the same name
        /// for the same TModel.
        /// </summary>
        public ModelDataProvider(Func<object, TModel> ToModel, Func<System.Windows.Point, bool> IsValidLocation)
            : base(typeof(TModel).Name)
        {
            this.ToModel = ToModel;
            this.IsValidLocation = IsValidLocation;
        }

        public override DragDropEffects AllowedEffects
        {
            get { return DragDropEffects.Copy | DragDropEffects.Move; }
        }

        public override DataProviderActions DataProviderActions
        {
            get { return DataProviderActions.QueryContinueDrag | DataProviderActions.GiveFeedback; }
        }


        /// <summary>
        /// Converted on every read from the current SourceObject, so it follows the state stored by
        /// IsSupportedContainerAndObject.
        /// </summary>
        public TModel DataObject
        {
            get { return this.ToModel(this.SourceObject); }
        }

        public override bool IsSupportedContainerAndObject(bool initFlag, object dragSourceContainer, object dragSourceObject, object dragOriginalSourceObject, Point location)
        {
            // The location is tested first, so a rejected position leaves the stored drag state
            // untouched.
            if (!this.IsValidLocation(location))
                return false;
            if (initFlag)
            {
                // Init runs before the new source fields are stored, so state from an earlier drag
                // is reset first.
                this.Init();
                this.SourceContainer = dragSourceContainer;
                this.SourceObject = dragSourceObject;
                this.OriginalSourceObject = dragOriginalSourceObject;
            }

            // The check uses the argument, not the stored object; `is TModel` is false for a null
            // conversion result.
            return this.ToModel(dragSourceObject) is TModel && dragSourceContainer is TContainer;
        }

        public override void DragSource_GiveFeedback(object sender, GiveFeedbackEventArgs e)
        {
            // These Effects values are set in the drop target's
            // DragOver event handler.
            if (e.Effects == System.Windows.DragDropEffects.Copy)
            {
                // Set Use default cursors flag to True on the event args.
                e.UseDefaultCursors = true;
                // Set the handled flag to true so that the framework
                // doesn't use the default drag cursors.
                e.Handled = true;
            }
            // Copy, Move and Link each select the default cursors; a combined value such as
            // Copy|Move matches none and leaves the event unhandled.
            if (e.Effects == System.Windows.DragDropEffects.Move)
            {
                e.UseDefaultCursors = true;
                e.Handled = true;
            }
            else if (e.Effects == System.Windows.DragDropEffects.Link)
            {
                e.UseDefaultCursors = true;
                e.Handled = true;
            }
        }
        public override void Unparent()
        {
            // Requires the source container's Items to be filled directly, since WPF rejects Items
            // changes while ItemsSource is set.
            var theObject = this.ToModel(this.SourceObject);
            var container = this.SourceContainer as TContainer;
            if (container != null && theObject != null)
            {
                container.Items.Remove(theObject);
            }
        }
    }


    /// <summary>Create Drag/Drop DataConsumer Target</summary>
    /// <typeparam name="TContainer">drag set Container Type</typeparam>
    /// <typeparam name="TModel">Model</typeparam>
    public class ModelDataConsumer<TContainer, TModel> : DataConsumerBase
        where TContainer : ItemsControl
    {
        public ModelDataConsumer()
            : base(new string[] { typeof(TModel).Name })
        {
        }


        public override DataConsumerActions DataConsumerActions
        {
            get { return DataConsumerActions.DragEnter | DataConsumerActions.DragOver | DataConsumerActions.Drop; }
        }


        public override void DropTarget_DragEnter(object sender, DragEventArgs e)
        {
            // DragEnter and DragOver only set the effect; only Drop moves the object.
            this.DragOverOrDrop(false, sender, e);
        }

        public override void DropTarget_DragOver(object sender, DragEventArgs e)
        {
            this.DragOverOrDrop(false, sender, e);
        }

        public override void DropTarget_Drop(object sender, DragEventArgs e)
        {
            this.DragOverOrDrop(true, sender, e);
        }


        private void DragOverOrDrop(bool bDrop, object sender, DragEventArgs e)
        {
            // Only a ModelDataProvider with the same type arguments is handled; any other drag
            // data leaves the event untouched.
            var ThePtr = this.GetData(e);
            var theTarget = ThePtr as ModelDataProvider<TContainer, TModel>;
            if (theTarget != null)
            {
                var srcContainer = theTarget.SourceContainer as TContainer;
                var theObject = theTarget.DataObject;
                // The target is the nearest TContainer at or above the element the event was
                // raised on.
                var theContainer = Utilities.FindParentControlIncludingMe<TContainer>(e.Source as DependencyObject);
                // The element under the drop is the insertion anchor; the model goes before it.
                var theNextObject = e.Source;
                if (theContainer != null)
                {
                    if (bDrop)
                    {
                        //--- Rearrange the containers elements ---
                        theTarget.Unparent();

                        if (theNextObject == null)
                        {
                            theContainer.Items.Add(theObject);
                        }
                        else
                        {
                            // The anchor is found only when it is itself an item of the container;
                            // otherwise IndexOf is -1 and the model is appended.
                            var iIndex = theContainer.Items.IndexOf(theNextObject);
                            if (iIndex >= 0)
                                theContainer.Items.Insert(iIndex, theObject);
                            else
                                theContainer.Items.Add(theObject);
                        }
                    }
                    e.Effects = System.Windows.DragDropEffects.Move;
                    e.Handled = true;
                }
                else
                {
                    // Over anything that isn't inside a TContainer the drop is refused with None.
                    e.Effects = System.Windows.DragDropEffects.None;
                    e.Handled = true;
                }
            }
        }

    }


    /// <summary>Create Drag/Drop DataConsumer Target</summary>
    /// <typeparam name="TSourceContainer">this consumer</typeparam>
    /// <typeparam name="TModel">Model</typeparam>
    public class ModelToListBoxItem<TSourceContainer, TModel> : DataConsumerBase
        where TSourceContainer : ItemsControl
    {
        /// <summary>
        /// Receives the dragged model and the target index, which is -1 when no item lies under the
        /// pointer; its result is ignored.
        /// </summary>
        Func<TModel, int, bool> handleDrop;
        public ModelToListBoxItem(Func<TModel, int, bool> handleDrop)
            : base(new string[] { typeof(TModel).Name })
        {
            this.handleDrop = handleDrop;
        }


        public override DataConsumerActions DataConsumerActions
        {
            get { return DataConsumerActions.DragEnter | DataConsumerActions.DragOver | DataConsumerActions.Drop; }
        }


        public override void DropTarget_DragEnter(object sender, DragEventArgs e)
        {
            this.DragOverOrDrop(false, sender, e);
        }

        public override void DropTarget_DragOver(object sender, DragEventArgs e)
        {
            this.DragOverOrDrop(false, sender, e);
        }

        public override void DropTarget_Drop(object sender, DragEventArgs e)
        {
            this.DragOverOrDrop(true, sender, e);
        }


        private void DragOverOrDrop(bool bDrop, object sender, DragEventArgs e)
        {
            var ThePtr = this.GetData(e);
            var theTarget = ThePtr as ModelDataProvider<TSourceContainer, TModel>;
            if (theTarget != null)
            {
                var theObject = theTarget.DataObject;
                var srcContainer = theTarget.SourceContainer as TSourceContainer;

                var listBox = Utilities.FindParentControlIncludingMe<ListBox>(e.Source as DependencyObject);
                var targetItem = Utilities.FindParentControlIncludingMe<ListBoxItem>(e.OriginalSource as DependencyObject);
                // Only a non-null model is checked here; the drop is accepted wherever the event
                // arrives.
                if (theObject != null)
                {
                    if (bDrop)
                    {
                        // The cast requires the event source to be the ListBox itself; the
                        // position is taken relative to it.
                        int iIndex = GetListViewItemFromPoint((ListBox)e.Source, e.GetPosition((IInputElement)e.Source));

                        this.handleDrop(theObject, iIndex);

                    }
                    e.Effects = DragDropEffects.Move;
                    e.Handled = true;
                }
                else
                {
                    e.Effects = DragDropEffects.None;
                    e.Handled = true;
                }
            }
        }

        private int GetListViewItemFromPoint(ListBox source, Point point)
        {
            // Expects the list box template to start with a Decorator holding a ScrollViewer; any
            // other template yields -1.
            var decorator = VisualTreeHelper.GetChild(source, 0) as Decorator;
            var scrollViewer = decorator != null ? decorator.Child as ScrollViewer : null;
            if (scrollViewer != null)
            {
                // Adding the scroll offsets shifts the point into content coordinates. Example:
                // point (10, 30) with vertical offset 100 becomes (10, 130).
                point.Offset(scrollViewer.HorizontalOffset, scrollViewer.VerticalOffset);

                foreach (var item in source.Items)
                {
                    // Items without a generated container are skipped, so only realised items can
                    // be hit.
                    var sourceItem = source.ItemContainerGenerator.ContainerFromItem(item) as ListBoxItem;
                    if (sourceItem == null)
                        continue;
                    // GetOffset gives the container's offset within its visual parent, against
                    // which the point is compared.
                    var currnetPosition = VisualTreeHelper.GetOffset(sourceItem);
                    var itemBounds = new Point(currnetPosition.X, currnetPosition.Y);
                    if (sourceItem != null && point.X >= itemBounds.X && point.X <= itemBounds.X + sourceItem.ActualWidth &&
                        point.Y >= itemBounds.Y && point.Y <= itemBounds.Y + sourceItem.ActualHeight)
                    {
                        // Items are usually data objects, found through the container's
                        // DataContext; if the container is itself the item, it is looked up
                        // directly.
                        var iIndex = source.Items.IndexOf(sourceItem.DataContext);

                        return iIndex >= 0 ? iIndex : source.Items.IndexOf(sourceItem);
                    }
                }
            }

            return -1;
        }

    }

}
