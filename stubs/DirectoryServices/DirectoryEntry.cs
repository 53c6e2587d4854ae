// Stand-in for System.DirectoryServices' DirectoryEntry family as IISManager uses it on IIS:// paths:
// the metabase is a tree of entries held in memory for the process, names compared without case.
using System;
using System.Collections;
using System.Collections.Generic;

namespace System.DirectoryServices
{
    public class DirectoryEntry : IDisposable
    {
        static readonly DirectoryEntry Metabase = new DirectoryEntry { path = "IIS:/" };
        internal readonly Dictionary<string, DirectoryEntry> children = new Dictionary<string, DirectoryEntry>(StringComparer.OrdinalIgnoreCase);
        readonly PropertyCollection properties = new PropertyCollection();
        DirectoryEntry bound, pendingParent;
        internal string path, name, schemaClass;

        DirectoryEntry() { bound = this; }

        // Binds to the entry at path: "IIS://server/service[/child...]"; server and service always exist.
        public DirectoryEntry(string path)
        {
            string[] parts = path.Substring(path.IndexOf("//") + 2).Split('/');
            DirectoryEntry at = Metabase;
            for (int i = 0; i < parts.Length && at != null; i++)
            {
                DirectoryEntry next;
                if (!at.children.TryGetValue(parts[i], out next) && i < 2)
                    at.children[parts[i]] = next = new DirectoryEntry { path = at.path + "/" + parts[i], name = parts[i] };
                at = next;
            }
            bound = at;
        }

        DirectoryEntry Entry
        {
            // A path that does not exist fails here, on first use, with InvalidOperationException;
            // System.DirectoryServices throws a COMException for it.
            get { if (bound == null) throw new InvalidOperationException("The path does not exist in the metabase."); return bound; }
        }

        public DirectoryEntries Children { get { return new DirectoryEntries(Entry); } }
        public PropertyCollection Properties { get { return Entry.properties; } }

        // AppCreate(inProcess) makes the entry an application: its AppRoot is its metabase path.
        public object Invoke(string methodName, params object[] args)
        {
            // Only AppCreate is handled, whereas the library passes any method name on to the ADSI
            // object.
            if (!string.Equals(methodName, "AppCreate", StringComparison.OrdinalIgnoreCase)) throw new NotSupportedException(methodName);
            Properties["AppRoot"].Value = "/LM" + Entry.path.Substring(Entry.path.IndexOf('/', 6));
            Properties["AppIsolated"].Value = (bool)args[0] ? 0 : 1;
            return null;
        }

        // An entry made by Children.Add joins its parent when committed.
        public void CommitChanges()
        {
            if (pendingParent != null) pendingParent.children[name] = this;
            pendingParent = null;
        }

        public void Close() { }
        public void Dispose() { }

        internal static DirectoryEntry NewChild(DirectoryEntry parent, string name, string schemaClass)
        {
            return new DirectoryEntry { path = parent.path + "/" + name, name = name, schemaClass = schemaClass, pendingParent = parent };
        }
    }

    public class DirectoryEntries
    {
        readonly DirectoryEntry parent;
        internal DirectoryEntries(DirectoryEntry parent) { this.parent = parent; }

        public DirectoryEntry Find(string name, string schemaClassName)
        {
            DirectoryEntry child;
            if (parent.children.TryGetValue(name, out child) && string.Equals(child.schemaClass, schemaClassName, StringComparison.OrdinalIgnoreCase))
                return child;
            // A missing child throws InvalidOperationException here, where the library throws a
            // COMException.
            throw new InvalidOperationException("No " + schemaClassName + " named " + name + " under " + parent.path);
        }

        public DirectoryEntry Add(string name, string schemaClassName)
        {
            return DirectoryEntry.NewChild(parent, name, schemaClassName);
        }
    }

    public class PropertyCollection
    {
        readonly Dictionary<string, PropertyValueCollection> values = new Dictionary<string, PropertyValueCollection>(StringComparer.OrdinalIgnoreCase);

        public PropertyValueCollection this[string propertyName]
        {
            get
            {
                PropertyValueCollection v;
                if (!values.TryGetValue(propertyName, out v)) values[propertyName] = v = new PropertyValueCollection();
                return v;
            }
        }
    }

    public class PropertyValueCollection : CollectionBase
    {
        public int Add(object value) { return List.Add(value); }
        public void Insert(int index, object value) { List.Insert(index, value); }

        // One value reads as itself, several as an array, none as null.
        public object Value
        {
            get { return Count == 0 ? null : Count == 1 ? List[0] : InnerList.ToArray(); }
            set { Clear(); if (value != null) List.Add(value); }
        }
    }
}
