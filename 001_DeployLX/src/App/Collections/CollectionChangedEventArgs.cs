/*
 * Carries one collection change notification: the kind of change and the item affected. The action
 * can be replaced after construction, but the item cannot.
 */
using System;
using System.ComponentModel;

namespace App.Collections
{
	internal class CollectionChangedEventArgs : EventArgs
	{
		/// <summary>
		/// Leaves item null and action at the enum's zero value.
		/// </summary>
		public CollectionChangedEventArgs()
		{
		}

		public CollectionChangedEventArgs(CollectionChangeAction action, object item)
		{
			this.item = item;
			this.action = action;
		}

		public object GetItem()
		{
			return this.item;
		}

		public CollectionChangeAction GetAction()
		{
			return this.action;
		}

		public void SetAction(CollectionChangeAction action)
		{
			this.action = action;
		}

		private object item;

		private CollectionChangeAction action;
	}
}
