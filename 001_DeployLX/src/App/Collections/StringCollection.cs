using System;
using System.Xml;

namespace App.Collections
{
	/// <summary>
	/// A list of strings that tells its subscribers of every addition and clearing, and reads and
	/// writes itself as one element per string, the string in an attribute.
	/// </summary>
	[Serializable]
	internal class StringCollection : NotifyingCollection<string>
	{
		/// <summary>
		/// Holds value, whatever its case: "Name" finds "name".
		/// </summary>
		public bool ContainsIgnoreCase(string value)
		{
			foreach (string item in this)
			{
				if (string.Equals(item, value, StringComparison.OrdinalIgnoreCase)) return true;
			}
			return false;
		}

		/// <summary>
		/// Adds the value of attributeName of each elementName element from the reader's position on,
		/// telling subscribers only when raiseEvents is set. An element without the attribute makes it
		/// fail.
		/// </summary>
		public bool ReadXml(XmlReader reader, string ns, string elementName, string attributeName, bool raiseEvents)
		{
			bool before = SetRaiseEvents(raiseEvents);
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
				SetRaiseEvents(before);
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
