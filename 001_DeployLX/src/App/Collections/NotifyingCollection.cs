using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using DeployLX.Licensing.v5;

namespace App.Collections
{
	/// <summary>
	/// A list that tells its subscribers of every addition and clearing, unless told not to.
	/// </summary>
	[Serializable]
	internal class NotifyingCollection<T> : Collection<T>
	{
		[NonSerialized] private CollectionChangedHandler changed;
		private bool raiseEvents = true;

		public void SubscribeChanged(CollectionChangedHandler handler)
		{
			this.changed += handler;
		}

		public void AddChangedHandler(CollectionChangedHandler handler) { SubscribeChanged(handler); }

		protected override void InsertItem(int index, T item)
		{
			base.InsertItem(index, item);
			OnChanged(CollectionChangeAction.Add, item);
		}

		protected override void ClearItems()
		{
			base.ClearItems();
			OnChanged(CollectionChangeAction.Refresh, this);
		}

		public void ClearWithoutEvents()
		{
			base.ClearItems();
		}

		/// <summary>
		/// Whether additions and clearing are told to the subscribers; returns what it was.
		/// </summary>
		public bool SetRaiseEvents(bool raiseEvents)
		{
			bool before = this.raiseEvents;
			this.raiseEvents = raiseEvents;
			return before;
		}

		/// <summary>
		/// Tells the subscribers to take the whole list afresh, as after the state it was read
		/// with is reset.
		/// </summary>
		public void ResetChanges()
		{
			OnChanged(CollectionChangeAction.Refresh, this);
		}

		private void OnChanged(CollectionChangeAction action, object item)
		{
			if (this.raiseEvents && this.changed != null) this.changed(this, new CollectionChangedEventArgs(action, item));
		}
	}
}
