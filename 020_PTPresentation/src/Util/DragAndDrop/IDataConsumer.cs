/*
 * Declares how a drop target takes part in drag and drop. DataConsumerActions is a flags enum with
 * one bit per drop-side event, and IDataConsumer exposes the set of events it handles plus one
 * handler for each event.
 */
using System;
using System.Windows;

namespace PTPresentation.Util.DragAndDrop
{
    [Flags()]
    public enum DataConsumerActions
    {
        None = 0x0000,
        /// <summary>
        /// AllowDropMask covers all four event bits: 0x1 | 0x2 | 0x4 | 0x8 = 0xF.
        /// </summary>
        AllowDropMask = 0x000F,
        DragEnter = 0x0001,
        DragOver = 0x0002,
        Drop = 0x0004,
        DragLeave = 0x0008
    }

    public interface IDataConsumer
    {
        DataConsumerActions DataConsumerActions {get;}        
        
        void DropTarget_DragEnter(Object sender, System.Windows.DragEventArgs e);
        void DropTarget_DragOver(Object sender, System.Windows.DragEventArgs e);
        void DropTarget_Drop(Object sender, System.Windows.DragEventArgs e);
        void DropTarget_DragLeave(Object sender, System.Windows.DragEventArgs e);
    }
}
