using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Xml;
using ns13;

namespace App.Collections
{
	/// <summary>
	/// A list of strings that tells its subscribers of every addition and clearing, and reads and
	/// writes itself as one element per string, the string in an attribute.
	/// </summary>
	[Serializable]
	internal class StringCollection : Collection<string>
	{
		[NonSerialized] private CollectionChangedHandler changed;
		private bool raiseEvents = true;

		public void SubscribeChanged(CollectionChangedHandler handler)
		{
			this.changed += handler;
		}

		public void AddChangedHandler(CollectionChangedHandler handler) { SubscribeChanged(handler); }

		protected override void InsertItem(int index, string item)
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

		private void OnChanged(CollectionChangeAction action, object item)
		{
			if (this.raiseEvents && this.changed != null) this.changed(this, new CollectionChangedEventArgs(action, item));
		}

		/// <summary>
		/// Adds the value of attributeName of each elementName element from the reader's position on,
		/// telling subscribers only when raiseEvents is set. An element without the attribute makes it
		/// fail.
		/// </summary>
		public bool ReadXml(XmlReader reader, string ns, string elementName, string attributeName, bool raiseEvents)
		{
			this.raiseEvents = raiseEvents;
			try
			{
				while (ns == null ? reader.IsStartElement(elementName) : reader.IsStartElement(elementName, ns))
				{
					string value = reader.GetAttribute(attributeName);
					if (value == null) return false;
					Add(value);
					reader.Skip();
				}
				return true;
			}
			finally
			{
				this.raiseEvents = true;
			}
		}

		public void WriteXml(XmlWriter writer, string ns, string elementName, string attributeName)
		{
			foreach (string item in this)
			{
				writer.WriteStartElement(elementName, ns);
				writer.WriteAttributeString(attributeName, item);
				writer.WriteEndElement();
			}
		}
	}
}
