/*
 * Declares the drag-source side of drag and drop. DataProviderActions flags name the source-side
 * events a provider handles. IDataProvider bundles the drag state (start position, source
 * container and objects, adorner), a check whether a container and object can be dragged, packing
 * of data into a DataObject, and the source-side event handlers.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace PTPresentation.Util.DragAndDrop
{
    [Flags()]
    public enum DataProviderActions
    {
        None = 0x00,
        QueryContinueDrag = 0x01,
        GiveFeedback = 0x02,
        DoDragDrop_Done = 0x04
    }

    public interface IDataProvider
    {
        void Init();
        
        Boolean AddAdorner { get; }
        Boolean NeedsCaptureMouse { get; }
        
        DefaultAdorner DragAdorner { get; set; }
        DragDropEffects AllowedEffects { get;}
        DataProviderActions DataProviderActions { get;}

        Point StartPosition { get; set; }

        object SourceContainer { get; set; }
        object SourceObject { get; set; }
        object OriginalSourceObject { get; set; }

        Boolean IsSupportedContainerAndObject(Boolean initFlag, Object dragSourceContainer, Object dragSourceObject, Object dragOriginalSourceObject, Point location);
        /// <summary>
        /// The DataObject is passed by reference, so an implementation may replace the instance as
        /// well as fill it.
        /// </summary>
        void SetData(ref DataObject data);
        
        void DragSource_QueryContinueDrag(Object sender, System.Windows.QueryContinueDragEventArgs e);
        void DragSource_GiveFeedback(Object sender, System.Windows.GiveFeedbackEventArgs e);
        void DoDragDrop_Done(DragDropEffects resultEffects);

        void Unparent();
    }
}
