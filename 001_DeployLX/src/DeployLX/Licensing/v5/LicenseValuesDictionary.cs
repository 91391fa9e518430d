/*
 * Holds license name/value string pairs in a StringDictionary and raises notifications when
 * entries are added, replaced or removed. Each mutator first calls CheckReadOnly, then changes the
 * base store, then runs a chain of event methods. OnItemAdded or OnRemoved calls OnChanged, which
 * calls OnValueChanged, so one change can reach up to three handler lists in turn. Content
 * persists as XML through WriteXml/ReadXml and their string wrappers, and binary serialization
 * carries that same XML text under one key. PushSnapshot and PopSnapshot save and restore the
 * whole content as a stack without raising events.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization;
using System.Security;
using System.Security.Permissions;
using System.Text;
using System.Xml;

using App.Exceptions;
using App.Collections;

namespace DeployLX.Licensing.v5 
{
	[Serializable]
	internal sealed class LicenseValuesDictionary : StringDictionary, INotifyValueChanged, ISerializable, IDictionary 
	{
		/// <summary>
		/// Set by MakeReadOnly and cleared nowhere in this class; GetObjectData does not write it,
		/// so a deserialized copy starts writable.
		/// </summary>
		private bool isReadOnly;
		/// <summary>
		/// Stack of DictionaryEntry arrays, created on the first PushSnapshot; snapshots are not
		/// serialized.
		/// </summary>
		private Stack transactions;

		/// <summary>
		/// Handler lists are never written by GetObjectData, so subscribers do not travel with a
		/// serialized dictionary.
		/// </summary>
		[NonSerialized] private CollectionChangedHandler itemAdded;
		[NonSerialized] private CollectionChangedHandler removedHandler;
		[NonSerialized] private CollectionChangedHandler changedHandler;
		[NonSerialized] private ChangeEventHandler valueChanged;

		/// <summary>
		/// A null item stops the whole chain before any handler runs; otherwise the added-handlers
		/// fire first, then OnChanged.
		/// </summary>
		private void OnItemAdded(CollectionChangedEventArgs e) 
		{
			if (e.GetItem() == null) 
			{
				return;
			}

			if (this.itemAdded != null) 
			{
				this.itemAdded(this, e);
			}

			this.OnChanged(e);
		}

		/// <summary>
		/// Same shape as OnItemAdded: removed-handlers fire first, then the general change chain.
		/// </summary>
		private void OnRemoved(CollectionChangedEventArgs e) 
		{
			if (e.GetItem() == null) 
			{
				return;
			}

			if (this.removedHandler != null) 
			{
				this.removedHandler(this, e);
			}

			this.OnChanged(e);
		}

		/// <summary>
		/// Takes the same lock on this instance that the ValueChanged accessors use while combining
		/// delegates.
		/// </summary>
		public void SubscribeChanged(CollectionChangedHandler value)
		{
			lock (this) 
			{
				this.changedHandler += value;
			}
		}

		private void OnChanged(CollectionChangedEventArgs e) 
		{
			if (e.GetItem() == null) 
			{
				return;
			}

			if (this.changedHandler != null) 
			{
				this.changedHandler(this, e);
			}

			this.OnValueChanged(e);
		}
		
		event ChangeEventHandler INotifyValueChanged.ValueChanged 
		{ 
			add { lock (this) { this.valueChanged += value; }} 
			remove { lock (this) { this.valueChanged -= value; }} 
		}

		/// <summary>
		/// Last link of the chain; it repackages the item and action as a CollectionChangeArgs with
		/// null as the first argument and this dictionary as the second.
		/// </summary>
		private void OnValueChanged(CollectionChangedEventArgs e) 
		{
			if (e.GetItem() == null) 
			{
				return;
			}
			
			if (this.valueChanged != null) 
			{
				this.valueChanged(this, new CollectionChangeArgs(null, this, e.GetItem(), e.GetAction()));
			}
		}

		public LicenseValuesDictionary()
		{
		}

		public override string this[string key] 
		{ 
			get { return base[key]; }
			// The existence test must run before base[key] is assigned, since afterwards the key
			// is always present. Example: setting "seats" twice fires OnItemAdded with Add, then
			// OnChanged with Refresh.
			set 
			{
				this.CheckReadOnly();
				bool contains = base.ContainsKey(key);

				base[key] = value;
				
				// Built with Add and switched to Refresh only for an existing key, so one args
				// object serves both branches.
				CollectionChangedEventArgs e = new CollectionChangedEventArgs(CollectionChangeAction.Add, new DictionaryEntry(key, value));
				if (!contains) this.OnItemAdded(e);
				else
				{
					e.SetAction(CollectionChangeAction.Refresh);
					this.OnChanged(e);
				}
			}
		}

		private void CheckReadOnly() 
		{
			// Passes a resource id; SecureLicenseException resolves the readable text.
			if (this.isReadOnly) throw new SecureLicenseException("E_LicenseReadOnly");
		}

		/// <summary>
		/// The base Add throws for a key already present, and notification is raised only while an
		/// added-handler is subscribed.
		/// </summary>
		public override void Add(string key, string value) 
		{
			this.CheckReadOnly();
			base.Add (key, value);
            if (this.itemAdded != null) this.OnItemAdded(new CollectionChangedEventArgs(CollectionChangeAction.Add, new DictionaryEntry(key, value)));
		}

		public override void Clear()
		{
			// The read-only check comes before the empty test, so even an empty read-only
			// dictionary throws.
			this.CheckReadOnly();
			
			if (this.Count == 0) return;
			// Entries are copied first because the Remove events are raised after base.Clear and
			// must still report each old key/value pair.
			ArrayList entries = new ArrayList();
			foreach (DictionaryEntry entry in this)
				entries.Add(entry);
			
			base.Clear();
			if (this.removedHandler != null || this.changedHandler != null)
			{
				for (int i = 0; i < entries.Count; i++) 
				{
					CollectionChangedEventArgs e = new CollectionChangedEventArgs(CollectionChangeAction.Remove, entries[i]);
					this.OnRemoved(e);
				}
			}
		}

		/// <summary>
		/// Empties the store with no read-only check and no events.
		/// </summary>
		internal void ClearWithoutEvents()
		{
			base.Clear();
		}
		
		public override void Remove(string key)
		{
			this.CheckReadOnly();
			// The value is read before removal so the Remove event can carry the pair that was
			// taken out.
			string val = this[key];
			base.Remove(key);

			if (this.removedHandler != null || this.changedHandler != null) this.OnRemoved(new CollectionChangedEventArgs(CollectionChangeAction.Remove, new DictionaryEntry(key, val)));
		}

		/// <summary>
		/// Matches prefixes case-insensitively, and a key shorter than the prefix never matches.
		/// Keys are gathered first and removed in a second loop so the Keys collection is not
		/// changed while it is being enumerated; each removal goes through Remove and raises its
		/// own event.
		/// </summary>
		public void RemoveByPrefix(string prefix) 
		{
			Guard.CheckFormalParameterNull(prefix, "prefix");
			
			ArrayList keys = new ArrayList();

			foreach (string key in this.Keys) 
			{
				if (key.Length >= prefix.Length && 0 == String.Compare(prefix, 0, key, 0, prefix.Length, true)) 
				{
					keys.Add(key);
				}
			}

			foreach (string key in keys) 
			{
				this.Remove(key);
			}
		}

		/// <summary>
		/// One-way switch: afterwards the indexer setter, Add, Clear, Remove, RemoveByPrefix and
		/// ReadXml throw, while ClearWithoutEvents and PopSnapshot still change content.
		/// </summary>
		void INotifyValueChanged.MakeReadOnly() 
		{
			this.isReadOnly = true;
		}
	
		/// <summary>
		/// An empty dictionary writes nothing, not even the wrapper element. Otherwise it writes
		/// one Value element per key, with the name as an attribute and the text as CDATA. Keys are
		/// sorted, so the same content always yields the same XML. A null localName becomes
		/// "Values".
		/// </summary>
		public void WriteXml(XmlWriter writer, string localName) 
		{
			if (this.Count == 0) return;

			Guard.CheckFormalParameterNull(writer, "writer");

			if (localName == null) localName = "Values";
			writer.WriteStartElement(localName);

			string[] keys = new string[this.Keys.Count];
			this.Keys.CopyTo(keys, 0);
			Array.Sort(keys);

			foreach (string key in keys) 
			{
                writer.WriteStartElement("Value");
                writer.WriteAttributeString("name", key);
				writer.WriteCData(this[key]);
				writer.WriteEndElement();
			}

			writer.WriteEndElement();
		}

		/// <summary>
		/// Replaces the current content, and the Clear call raises Remove events for the old
		/// entries. The wrapper element's name is remembered so the loop stops at its end tag. Each
		/// child element supplies one entry, taken from its value attribute or, when that attribute
		/// is absent, from its text. A child with no name adds nothing.
		/// </summary>
		public void ReadXml(XmlReader reader) 
		{
			Guard.CheckFormalParameterNull(reader, "reader");
			
			if (this.Count > 0) this.Clear();
			
			reader.MoveToContent();
			string localName = reader.Name;

			// Steps from the wrapper's start tag to its first child.
			reader.Read();
			while (!reader.EOF) 
			{
				if (reader.IsStartElement()) 
				{
					string name = reader.GetAttribute("name");
					string value = reader.GetAttribute("value");
                    
					if (name != null && name.Length > 0) 
					{
						if (value == null) 
						{
							reader.Read();
							value = reader.ReadString();
							// Empty text adds nothing and continues from the reader's current
							// position.
							if (value == null || value.Length == 0) continue;
						}
						this.Add(name, value);
					}
					reader.Skip();
				} 
				else if (reader.Name == localName) 
				{
					break;
				}
				else reader.Read();
			}
			// Moves past the wrapper's end tag so the caller's reader sits on the next node.
			reader.Read();
		}

		public string ToXmlString() 
		{
			using (MemoryStream stream = new MemoryStream(512)) 
			{
				// UTF-8 without a byte-order mark, so the decoded string does not start with a BOM
				// character.
				XmlTextWriter writer = new XmlTextWriter(stream, new UTF8Encoding(false));
				writer.WriteStartDocument();
				writer.Indentation = 1;
				writer.IndentChar = '\t';
				writer.Formatting = Formatting.Indented;

				this.WriteXml(writer, "Values");

				// Closing flushes the writer into the stream; ToArray before this could miss
				// buffered output.
				writer.Close();
				stream.Flush();
				return Encoding.UTF8.GetString(stream.ToArray());
			}
		}

		public void FromXmlString(string xml) 
		{
			using (StringReader stream = new StringReader(xml)) 
			{
				XmlTextReader reader = new XmlTextReader(stream);
				// DTD processing is prohibited, so a document that carries a DTD fails to parse.
				reader.DtdProcessing = DtdProcessing.Prohibit;
				this.ReadXml(reader);
				reader.Close();
			}
		}

		/// <summary>
		/// Copies the current entries into an array and pushes it; no events are raised.
		/// </summary>
		internal void PushSnapshot() 
		{
			if (this.transactions == null) this.transactions = new Stack();
			DictionaryEntry[] snapshot = new DictionaryEntry[this.Count];
			this.CopyTo(snapshot, 0);
			this.transactions.Push(snapshot);
		}

		/// <summary>
		/// Restores the newest snapshot through base methods, so neither the read-only check nor
		/// any event runs. Calling it without a matching push throws InvalidOperationException.
		/// </summary>
		internal void PopSnapshot() 
		{
			if (this.transactions == null) throw new InvalidOperationException();
			DictionaryEntry[] snapshot = this.transactions.Pop() as DictionaryEntry[];
			if (snapshot == null) throw new InvalidOperationException();

			base.Clear();
			foreach (DictionaryEntry entry in snapshot) 
			{
				base.Add(entry.Key as string, entry.Value as string);
			}
		}




		/// <summary>
		/// Non-string keys or values become null through the as casts before reaching the string
		/// overloads.
		/// </summary>
		void IDictionary.Add(object key, object value) 
		{
			this.Add(key as string, value as string);
		}

		void IDictionary.Clear() 
		{
			this.Clear();
		}

		bool IDictionary.Contains(object key) 
		{
			return this.ContainsKey(key as string);
		}

		IDictionaryEnumerator IDictionary.GetEnumerator() 
		{
			return this.GetEnumerator() as IDictionaryEnumerator;
		}

		bool IDictionary.IsFixedSize 
		{
			get { return false; }
		}

		bool IDictionary.IsReadOnly 
		{
			get { return false; }
		}

		ICollection IDictionary.Keys 
		{
			get { return this.Keys; }
		}

		void IDictionary.Remove(object key) 
		{
			this.Remove(key as string);
		}

		ICollection IDictionary.Values 
		{
			get { return this.Values; }
		}

		object IDictionary.this[object key] 
		{
			get { return this[key as string]; }
			set { this[key as string] = value as string; }
		}

		/// <summary>
		/// Marked obsolete as an error, so callers fail to compile; if it is reached anyway it
		/// throws NotSupportedException.
		/// </summary>
		[Obsolete("Declared only for serialization compatability, do not use.", true), EditorBrowsable(EditorBrowsableState.Never)]
		public void Add(string s) 
		{
			throw new NotSupportedException();
		}

		[SecurityCritical]
		[SecurityPermission(SecurityAction.LinkDemand, SerializationFormatter=true)]
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The whole content travels as one XML string under "Collection".
			info.AddValue("Collection", this.ToXmlString());
		}

		private LicenseValuesDictionary(SerializationInfo info, StreamingContext context) 
		{
			// Rebuilds the entries by parsing that string; on this new empty instance ReadXml
			// skips its Clear because Count is zero.
			this.FromXmlString(info.GetString("Collection"));
		}
	}
}
