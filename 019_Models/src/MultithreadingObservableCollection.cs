/*
 * An ObservableCollection that hands every mutation to one dispatcher thread, so bound controls
 * get change notifications on the thread that owns them. Each override calls CheckAccess first. On
 * the dispatcher thread it calls the base implementation. On any other thread it calls
 * Dispatcher.Invoke at Send priority with a delegate to the same override, which then runs on the
 * dispatcher thread and takes the first branch. Invoke blocks the calling thread until the change
 * has been applied.
 */
using System.Collections.ObjectModel;
using System.Windows.Threading;


namespace Models
{
	public class MultithreadingObservableCollection<T> : ObservableCollection<T>
	{
		#region Member Variables

		/// <summary>
		/// Set once by a constructor. The parameterless constructor captures the dispatcher of the
		/// constructing thread, so build the collection on the UI thread.
		/// </summary>
		private Dispatcher dispatcherUIThread;

		#endregion


		#region Properties

		public Dispatcher Dispatcher { get { return dispatcherUIThread; } }

		#endregion


		#region Constructors

		public MultithreadingObservableCollection( Dispatcher dispatcher )
		{
			this.dispatcherUIThread = dispatcher;
		}
		public MultithreadingObservableCollection()
		{
			this.dispatcherUIThread = Dispatcher.CurrentDispatcher;
		}

		#endregion


		#region Public methods

		protected override void SetItem( int index, T item )
		{
			if( dispatcherUIThread.CheckAccess() )
			{
				base.SetItem( index, item );
				return;
			}
			// Invoke passes its object argument as the first parameter and the params array as the
			// rest, so index and item reach SetItem in order.
			dispatcherUIThread.Invoke( DispatcherPriority.Send, new SetItemCallback( this.SetItem ), index, new object[] { item } );
		}
		protected override void RemoveItem( int index )
		{
			if( dispatcherUIThread.CheckAccess() )
			{
				base.RemoveItem( index );
				return;
			}
			dispatcherUIThread.Invoke( DispatcherPriority.Send, new RemoveItemCallback( this.RemoveItem ), index );
		}
		protected override void ClearItems()
		{
			if( dispatcherUIThread.CheckAccess() )
			{
				base.ClearItems();
				return;
			}
			dispatcherUIThread.Invoke( DispatcherPriority.Send, new ClearItemsCallback( this.ClearItems ) );
		}
		protected override void InsertItem( int index, T item )
		{
			// InsertItem alone accepts a null dispatcher and then inserts directly on the calling
			// thread.
			if ( dispatcherUIThread != null )
			{
				if( dispatcherUIThread.CheckAccess() )
				{
					base.InsertItem( index, item );
					return;
				}
				dispatcherUIThread.Invoke( DispatcherPriority.Send, new InsertItemCallback( this.InsertItem ), index, new object[] { item } );
			}
			else
				base.InsertItem( index, item );
		}
		protected override void MoveItem( int oldIndex, int newIndex )
		{
			if( dispatcherUIThread.CheckAccess() )
			{
				base.MoveItem( oldIndex, newIndex );
				return;
			}
			dispatcherUIThread.Invoke( DispatcherPriority.Send, new MoveItemCallback( this.MoveItem ), oldIndex, new object[] { newIndex } );
		}

		#endregion


		#region Delegates

		/// <summary>
		/// Private delegate types matching each override's signature, because Dispatcher.Invoke
		/// takes a Delegate.
		/// </summary>
		private delegate void SetItemCallback( int index, T item );
		private delegate void RemoveItemCallback( int index );
		private delegate void ClearItemsCallback();
		private delegate void InsertItemCallback( int index, T item );
		private delegate void MoveItemCallback( int oldIndex, int newIndex );

		#endregion
	}
}
