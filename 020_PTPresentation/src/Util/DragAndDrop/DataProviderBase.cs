/*
 * Base classes for the two ends of a drag. A provider describes what is dragged from a source and
 * puts itself into the drag data. A consumer at a drop target pulls that data back out by format
 * name. Both have empty virtual handlers, so subclasses override only the drag steps named in
 * their action flags.
 */
using System.Windows;

namespace PTPresentation.Util.DragAndDrop
{
    /// <summary>Drag source side: puts itself into the drag data under its format name.</summary>
    public abstract class DataProviderBase<TContainer, TObject> : IDataProvider
    {
        readonly string dataFormatString;

        protected DataProviderBase(string dataFormatString)
        {
            this.dataFormatString = dataFormatString;
        }

        public virtual bool AddAdorner => false;
        public virtual bool NeedsCaptureMouse => false;
        public DefaultAdorner DragAdorner { get; set; }
        public abstract DragDropEffects AllowedEffects { get; }
        public abstract DataProviderActions DataProviderActions { get; }
        public Point StartPosition { get; set; }
        public object SourceContainer { get; set; }
        public object SourceObject { get; set; }
        public object OriginalSourceObject { get; set; }

        public virtual void Init()
        {
            // Clears what the previous drag stored, so a reused provider does not carry an old
            // source into the next drag.
            SourceContainer = SourceObject = OriginalSourceObject = null;
            DragAdorner = null;
        }

        public abstract bool IsSupportedContainerAndObject(bool initFlag, object dragSourceContainer, object dragSourceObject, object dragOriginalSourceObject, Point location);

        public virtual void SetData(ref DataObject data)
        {
            // Stores the provider object itself, not the dragged item, so a consumer reading this
            // format gets SourceObject, StartPosition and the other drag details from it.
            data.SetData(dataFormatString, this);
        }

        public virtual void DragSource_QueryContinueDrag(object sender, QueryContinueDragEventArgs e) { }

        public virtual void DragSource_GiveFeedback(object sender, GiveFeedbackEventArgs e) { }

        public virtual void DoDragDrop_Done(DragDropEffects resultEffects) { }

        public virtual void Unparent() { }
    }

    /// <summary>Drop target side: accepts drag data offered under one of its format names.</summary>
    public abstract class DataConsumerBase : IDataConsumer
    {
        readonly string[] dataFormats;

        protected DataConsumerBase(string[] dataFormats)
        {
            this.dataFormats = dataFormats;
        }

        public abstract DataConsumerActions DataConsumerActions { get; }

        public virtual void DropTarget_DragEnter(object sender, DragEventArgs e) { }
        public virtual void DropTarget_DragOver(object sender, DragEventArgs e) { }
        public virtual void DropTarget_Drop(object sender, DragEventArgs e) { }
        public virtual void DropTarget_DragLeave(object sender, DragEventArgs e) { }

        /// <summary>
        /// Formats are tried in the order given to the constructor, and the first one present wins;
        /// returns null when the drag carries none of them.
        /// </summary>
        protected object GetData(DragEventArgs e)
        {
            foreach (var format in dataFormats)
                if (e.Data.GetDataPresent(format))
                    return e.Data.GetData(format);
            return null;
        }
    }
}
