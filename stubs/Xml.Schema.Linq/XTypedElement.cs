// Stand-in for the LinqToXsd runtime (Xml.Schema.Linq): typed element views over System.Xml.Linq elements, with the members generated code calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;

namespace Xml.Schema.Linq
{
    public enum SchemaOrigin { None, Element, Fragment, Local }

    public class LinqToXsdException : Exception
    {
        public LinqToXsdException(string message) : base(message) { }
    }

    /// <summary>What a generated class tells the runtime about itself: its schema name, child element types and content order.</summary>
    public interface IXMetaData
    {
        Dictionary<XName, Type> LocalElementsDictionary { get; }
        XName SchemaName { get; }
        SchemaOrigin TypeOrigin { get; }
        ILinqToXsdTypeManager TypeManager { get; }
        ContentModelEntity GetContentModel();
    }

    public interface ILinqToXsdTypeManager
    {
        XmlSchemaSet Schemas { get; set; }
        Dictionary<XName, Type> GlobalTypeDictionary { get; }
        Dictionary<XName, Type> GlobalElementDictionary { get; }
        Dictionary<Type, Type> RootContentTypeMapping { get; }
    }

    /// <summary>The content model of a type: the order its child elements take.</summary>
    public class ContentModelEntity
    {
        internal virtual IEnumerable<XName> Names { get { return Enumerable.Empty<XName>(); } }
    }

    public class NamedContentModelEntity : ContentModelEntity
    {
        private readonly XName name;
        public NamedContentModelEntity(XName name) { this.name = name; }
        internal override IEnumerable<XName> Names { get { yield return name; } }
    }

    public class SequenceContentModelEntity : ContentModelEntity
    {
        private readonly ContentModelEntity[] items;
        public SequenceContentModelEntity(params ContentModelEntity[] items) { this.items = items ?? new ContentModelEntity[0]; }
        internal override IEnumerable<XName> Names { get { return items.SelectMany(i => i.Names); } }
    }

    /// <summary>A typed view over one XElement (Untyped); the properties of a generated class read and write its children.</summary>
    public abstract class XTypedElement
    {
        private XElement element;

        public XElement Untyped
        {
            get
            {
                if (element == null) element = new XElement(((IXMetaData)this).SchemaName);
                return element;
            }
            set { element = value; }
        }

        public abstract XTypedElement Clone();

        public override string ToString() { return Untyped.ToString(); }

        protected XElement GetElement(XName name) { return Untyped.Element(name); }

        /// <summary>Sets the text of the child element (adds it in content-model order when missing); null removes it.</summary>
        protected void SetElement(XName name, object value, XmlSchemaDatatype datatype)
        {
            XElement child = Untyped.Element(name);
            if (value == null) { if (child != null) child.Remove(); return; }
            // The datatype argument is not used in this stub: the text comes from ToXmlString,
            // chosen by the value's CLR type. LinqToXsd, unlike this stub, formats the value by
            // the schema datatype it is given.
            string text = XTypedServices.ToXmlString(value);
            if (child != null) child.Value = text;
            else Insert(new XElement(name, text));
        }

        /// <summary>Puts the typed element's XML in place of the child element of that name; null removes it.</summary>
        protected void SetElement(XName name, XTypedElement value)
        {
            XElement child = Untyped.Element(name);
            if (value == null) { if (child != null) child.Remove(); return; }
            XElement e = value.Untyped;
            if (e == child) return;
            if (e.Parent != null) { e = new XElement(e); value.Untyped = e; }
            e.Name = name;
            if (child != null) child.ReplaceWith(e);
            else Insert(e);
        }

        /// <summary>Adds a child after the last child whose name comes before it (or is it) in the content model.</summary>
        internal void Insert(XElement e)
        {
            var order = ((IXMetaData)this).GetContentModel();
            List<XName> names = order == null ? new List<XName>() : order.Names.ToList();
            int pos = names.IndexOf(e.Name);
            if (pos < 0) { Untyped.Add(e); return; }
            XElement after = Untyped.Elements().LastOrDefault(c => { int p = names.IndexOf(c.Name); return p >= 0 && p <= pos; });
            if (after != null) after.AddAfterSelf(e);
            else
            {
                XElement before = Untyped.Elements().FirstOrDefault(c => names.IndexOf(c.Name) > pos);
                if (before != null) before.AddBeforeSelf(e); else Untyped.Add(e);
            }
        }
    }

    /// <summary>A live list over the repeated child elements of one name; changes edit the XML.</summary>
    public class XTypedList<T> : IList<T> where T : XTypedElement, new()
    {
        private readonly XTypedElement container;
        private readonly ILinqToXsdTypeManager typeManager;
        private readonly XName name;

        public XTypedList(XTypedElement container, ILinqToXsdTypeManager typeManager, XName itemXsdName)
        {
            this.container = container;
            this.typeManager = typeManager;
            this.name = itemXsdName;
        }

        public static XTypedList<T> Initialize(XTypedElement container, ILinqToXsdTypeManager typeManager, IEnumerable<T> items, XName itemXsdName)
        {
            var list = new XTypedList<T>(container, typeManager, itemXsdName);
            foreach (T item in items) list.Add(item);
            return list;
        }

        private List<XElement> Items { get { return container.Untyped.Elements(name).ToList(); } }
        private T Wrap(XElement e) { return XTypedServices.ToXTypedElement<T>(e, typeManager); }
        private XElement Adopt(T item)
        {
            XElement e = item.Untyped;
            if (e.Parent != null) { e = new XElement(e); item.Untyped = e; }
            e.Name = name;
            return e;
        }

        public T this[int index]
        {
            get { return Wrap(Items[index]); }
            set { Items[index].ReplaceWith(Adopt(value)); }
        }
        public int Count { get { return Items.Count; } }
        public bool IsReadOnly { get { return false; } }

        public void Add(T item)
        {
            var items = Items;
            if (items.Count > 0) items[items.Count - 1].AddAfterSelf(Adopt(item));
            else container.Insert(Adopt(item));
        }
        public void Clear() { foreach (var e in Items) e.Remove(); }
        public bool Contains(T item) { return IndexOf(item) >= 0; }
        public void CopyTo(T[] array, int arrayIndex) { foreach (T t in this) array[arrayIndex++] = t; }
        public int IndexOf(T item) { return item == null ? -1 : Items.IndexOf(item.Untyped); }
        public void Insert(int index, T item)
        {
            var items = Items;
            if (index >= items.Count) Add(item); else items[index].AddBeforeSelf(Adopt(item));
        }
        public bool Remove(T item)
        {
            int i = IndexOf(item);
            if (i < 0) return false;
            RemoveAt(i);
            return true;
        }
        public void RemoveAt(int index) { Items[index].Remove(); }
        public IEnumerator<T> GetEnumerator() { return Items.Select(Wrap).GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>Loading, parsing, saving, cloning and value conversion for typed elements.</summary>
    public static class XTypedServices
    {
        public static readonly Dictionary<Type, Type> EmptyTypeMappingDictionary = new Dictionary<Type, Type>();

        /// <summary>The typed view of an element as T (null for null).</summary>
        public static T ToXTypedElement<T>(XElement xe, ILinqToXsdTypeManager typeManager) where T : XTypedElement, new()
        {
            if (xe == null) return null;
            // The type manager is ignored here, so the view is always a T. LinqToXsd, unlike this
            // stub, consults the type manager and can give the derived type named by the element's
            // xsi:type.
            return new T { Untyped = xe };
        }

        /// <summary>The typed view of a root element by its name among the type manager's global elements; null when unknown.</summary>
        public static XTypedElement ToXTypedElement(XElement xe, ILinqToXsdTypeManager typeManager)
        {
            Type t;
            if (xe == null || !typeManager.GlobalElementDictionary.TryGetValue(xe.Name, out t)) return null;
            var typed = (XTypedElement)Activator.CreateInstance(t);
            typed.Untyped = xe;
            return typed;
        }

        public static T Load<T>(string xmlFile) where T : XTypedElement, new() { return Root<T>(XDocument.Load(xmlFile).Root); }
        public static T Load<T>(TextReader reader) where T : XTypedElement, new() { return Root<T>(XDocument.Load(reader).Root); }
        public static T Parse<T>(string xml) where T : XTypedElement, new() { return Root<T>(XDocument.Parse(xml).Root); }

        private static T Root<T>(XElement root) where T : XTypedElement, new()
        {
            var typed = new T();
            XName expected = ((IXMetaData)typed).SchemaName;
            if (root == null || root.Name != expected)
                throw new LinqToXsdException("Invalid root element in xml document: " + (root == null ? "none" : root.Name.ToString()) + ", expected " + expected);
            typed.Untyped = root;
            return typed;
        }

        public static void Save(string xmlFile, XElement xe) { xe.Save(xmlFile); }
        public static void Save(TextWriter tw, XElement xe) { xe.Save(tw); }
        public static void Save(XmlWriter xmlWriter, XElement xe) { xe.Save(xmlWriter); }

        public static T CloneXTypedElement<T>(T source) where T : XTypedElement, new()
        {
            return new T { Untyped = new XElement(source.Untyped) };
        }

        /// <summary>The element's text as T; a missing element gives T's default.</summary>
        public static T ParseValue<T>(XElement element, XmlSchemaDatatype datatype)
        {
            if (element == null) return default(T);
            string s = element.Value;
            object v;
            if (typeof(T) == typeof(string)) v = s;
            else if (typeof(T) == typeof(bool)) v = XmlConvert.ToBoolean(s.Trim());
            else if (typeof(T) == typeof(int)) v = XmlConvert.ToInt32(s.Trim());
            else if (typeof(T) == typeof(double)) v = XmlConvert.ToDouble(s.Trim());
            else v = datatype.ChangeType(datatype.ParseValue(s, null, null), typeof(T));
            return (T)v;
        }

        public static void SetList<T>(XTypedList<T> list, IList<T> value) where T : XTypedElement, new()
        {
            var items = value.ToList();
            list.Clear();
            foreach (T item in items) list.Add(item);
        }

        internal static string ToXmlString(object value)
        {
            if (value is bool) return XmlConvert.ToString((bool)value);
            if (value is int) return XmlConvert.ToString((int)value);
            if (value is double) return XmlConvert.ToString((double)value);
            if (value is DateTime) return XmlConvert.ToString((DateTime)value, XmlDateTimeSerializationMode.RoundtripKind);
            return Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
