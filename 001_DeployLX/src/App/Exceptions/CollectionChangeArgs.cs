/*
 * Carries event data for a keyed collection change: a key and an item, plus a related item and a
 * CollectionChangeAction when the four-argument constructor is used. Every instance also owns a
 * stack of pending items.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace App.Exceptions
{
  internal class CollectionChangeArgs : EventArgs
  {
    private string key;
    private object item;
    private object relatedItem;
    private CollectionChangeAction action;
    /// <summary>
    /// Each instance gets its own empty stack, and the property exposes it without a setter, so
    /// callers push and pop on it but cannot replace it.
    /// </summary>
    private Stack pendingItems = new Stack();

    /// <summary>
    /// Leaves relatedItem null and action at the enum's zero default.
    /// </summary>
    public CollectionChangeArgs(string key, object item)
    {
      this.key = key;
      this.item = item;
    }

    public CollectionChangeArgs(
      string key,
      object item,
      object relatedItem,
      CollectionChangeAction action)
    {
      this.key = key;
      this.item = item;
      this.relatedItem = relatedItem;
      this.action = action;
    }

    public string Key
    {
      get { return this.key; }
      set { this.key = value; }
    }

    public Stack PendingItems
    {
      get { return this.pendingItems; }
    }
  }
}
