// Stand-in for the content server's repository (see Program.cs): the content lives in one XML
// document, loaded from the data file the server is started with and written back to it after
// every change. Every object is an <item id type name>: folders hold their children, and values
// are <v n t>, references <ref n ids> (one item) or <refs n ids> (a list), lists of text
// <strings n>, and an item's own metadata values <custom>.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

namespace ContentServer
{
    public class Store
    {
        public const long CAPABILITY_DELETE = 16;
        readonly XmlDocument doc = new XmlDocument();
        readonly string file;
        long nextId;

        public Store(string file)
        {
            this.file = file;
            doc.Load(file);
            foreach (XmlElement e in doc.SelectNodes("//item"))
                nextId = Math.Max(nextId, Id(e));
        }

        public void Save() { lock (this) doc.Save(file); }

        public string UserName { get { return doc.DocumentElement.GetAttribute("user"); } }
        public XmlElement Root { get { return (XmlElement)doc.SelectSingleNode("/*/item[@type='FOLDER']"); } }

        public static long Id(XmlElement e) { return long.Parse(e.GetAttribute("id"), CultureInfo.InvariantCulture); }
        public static string Name(XmlElement e) { return e.GetAttribute("name"); }
        public static string Type(XmlElement e) { return e.GetAttribute("type"); }
        public static XmlElement Parent(XmlElement e) { XmlElement p = e.ParentNode as XmlElement; return p != null && p.Name == "item" ? p : null; }

        public XmlElement Find(long id) { return (XmlElement)doc.SelectSingleNode("//item[@id='" + id + "']"); }

        public XmlElement Get(long id)
        {
            XmlElement e = Find(id);
            if (e == null) throw new FdkFault("ItemNotFound", "No item with id " + id);
            return e;
        }

        public List<XmlElement> All(string type)
        {
            List<XmlElement> list = new List<XmlElement>();
            foreach (XmlElement e in doc.SelectNodes("//item[@type='" + type + "']")) list.Add(e);
            return list;
        }

        public static List<XmlElement> Children(XmlElement e)
        {
            List<XmlElement> list = new List<XmlElement>();
            foreach (XmlNode c in e.ChildNodes) if (c is XmlElement && c.Name == "item") list.Add((XmlElement)c);
            return list;
        }

        public static XmlElement Child(XmlElement folder, string name)
        {
            foreach (XmlElement c in Children(folder))
                if (string.Equals(Name(c), name, StringComparison.OrdinalIgnoreCase)) return c;
            return null;
        }

        /// <summary>The item at an absolute path ("/" is the root), or null.</summary>
        public XmlElement Resolve(string path)
        {
            XmlElement e = Root;
            foreach (string part in path.Split('/'))
                if (part.Length > 0 && e != null) e = Child(e, part);
            return e;
        }

        public static string PathOf(XmlElement e)
        {
            string path = "";
            for (; Parent(e) != null; e = Parent(e)) path = "/" + Name(e) + path;
            return path.Length == 0 ? "/" : path;
        }

        /// <summary>An item's value: an object, an XmlElement (a reference), a List of them, a
        /// string[], or the list of its own metadata values (CUSTOM_ALL).</summary>
        public object Raw(XmlElement e, string name)
        {
            switch (name)
            {
                case "ID": return Id(e);
                case "NAME": return Name(e);
                case "PATH": return PathOf(e);
                case "PARENT": return Parent(e);
                case "CUSTOM_ALL": return e.SelectSingleNode("custom") == null ? null : Values((XmlElement)e.SelectSingleNode("custom"));
            }
            XmlElement v = (XmlElement)e.SelectSingleNode("*[@n='" + name + "']");
            if (v == null)
            {
                // Configurations are inherited from the nearest folder above that has one.
                if ((name == "CATEGORY_CONFIGURATION" || name == "RECORD_CONFIGURATION") && Parent(e) != null)
                    return Raw(Parent(e), name);
                if (Parent(e) == null) return null;
                if (name == "CAPABILITIES") return -1L;
                if (name == "IS_RECORD") return false;
                if (name == "CAN_RECORDIZE") return Type(e) == "DOCUMENT" && !true.Equals(Raw(e, "IS_RECORD"));
                return null;
            }
            switch (v.Name)
            {
                case "ref": return Get(long.Parse(v.GetAttribute("ids"), CultureInfo.InvariantCulture));
                case "refs":
                    List<XmlElement> list = new List<XmlElement>();
                    foreach (string id in v.GetAttribute("ids").Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                        list.Add(Get(long.Parse(id, CultureInfo.InvariantCulture)));
                    return list;
                case "strings": return v.InnerText.Split('|');
                default: return Typed(v);
            }
        }

        static object Typed(XmlElement v)
        {
            string t = v.InnerText;
            switch (v.GetAttribute("t"))
            {
                case "long": return long.Parse(t, CultureInfo.InvariantCulture);
                case "int": return int.Parse(t, CultureInfo.InvariantCulture);
                case "boolean": return t == "true";
                case "double": return double.Parse(t, CultureInfo.InvariantCulture);
                case "dateTime": return XmlConvert.ToDateTime(t, XmlDateTimeSerializationMode.RoundtripKind);
                default: return t;
            }
        }

        public static Dictionary<string, object> Values(XmlElement holder)
        {
            Dictionary<string, object> map = new Dictionary<string, object>();
            foreach (XmlElement v in holder.SelectNodes("v")) map[v.GetAttribute("n")] = Typed(v);
            return map;
        }

        /// <summary>A value by path "A:B:C": each step but the last goes through a reference.</summary>
        public object Value(XmlElement e, string path)
        {
            int colon = path.IndexOf(':');
            if (colon < 0) return Raw(e, path);
            XmlElement next = Raw(e, path.Substring(0, colon)) as XmlElement;
            return next == null ? null : Value(next, path.Substring(colon + 1));
        }

        /// <summary>The item as the client reads it: id, name, type and the attributes asked for,
        /// each attribute request with its own nested requests for the items it reaches.</summary>
        public Struct Item(XmlElement e, IList attrReqs)
        {
            SoapArray attrs = null;
            if (attrReqs != null)
            {
                List<Struct> nv = new List<Struct>();
                foreach (Dictionary<string, object> req in attrReqs)
                {
                    string name = (string)req["attributeName"];
                    object nested;
                    req.TryGetValue("requestedAttributes", out nested);
                    nv.Add(NamedValue(name, ToSoap(Value(e, name), nested as IList)));
                }
                attrs = new SoapArray("tns:NamedValue", nv);
            }
            return new Struct("Item").Add("requestedAttributes", attrs).Add("name", Name(e)).Add("type", Type(e)).Add("id", Id(e));
        }

        public static Struct NamedValue(string name, object value) { return new Struct("NamedValue").Add("name", name).Add("value", value); }

        public object ToSoap(object raw, IList nested)
        {
            if (raw is XmlElement) return Item((XmlElement)raw, nested);
            if (raw is List<XmlElement>)
            {
                List<Struct> items = new List<Struct>();
                foreach (XmlElement e in (List<XmlElement>)raw) items.Add(Item(e, nested));
                return new SoapArray("tns:Item", items);
            }
            if (raw is string[]) return new SoapArray("xsd:string", (string[])raw);
            if (raw is Dictionary<string, object>)
            {
                List<Struct> nv = new List<Struct>();
                foreach (KeyValuePair<string, object> p in (Dictionary<string, object>)raw) nv.Add(NamedValue(p.Key, p.Value));
                return new SoapArray("tns:NamedValue", nv);
            }
            return raw;
        }

        public XmlElement NewItem(XmlElement parent, string type, string name)
        {
            XmlElement e = doc.CreateElement("item");
            e.SetAttribute("id", (++nextId).ToString(CultureInfo.InvariantCulture));
            e.SetAttribute("type", type);
            e.SetAttribute("name", name);
            (parent ?? doc.DocumentElement).AppendChild(e);
            return e;
        }

        /// <summary>A deep copy under folder, every item in it with a new id.</summary>
        public XmlElement CopyTo(XmlElement e, XmlElement folder)
        {
            XmlElement copy = (XmlElement)e.CloneNode(true);
            folder.AppendChild(copy);
            foreach (XmlElement i in copy.SelectNodes("descendant-or-self::item"))
            {
                i.SetAttribute("id", (++nextId).ToString(CultureInfo.InvariantCulture));
                // A copy gets categories of its own, so values set on it leave the original's alone.
                List<XmlElement> cats = Raw(i, "CATEGORIES") as List<XmlElement>;
                if (cats != null) Set(i, "CATEGORIES", cats.ConvertAll(c => CopyTo(c, (XmlElement)c.ParentNode)));
            }
            return copy;
        }

        public void Set(XmlElement e, string name, object value)
        {
            XmlElement v = (XmlElement)e.SelectSingleNode("*[@n='" + name + "']");
            if (v != null) e.RemoveChild(v);
            if (value != null) e.AppendChild(NewValue(name, value));
        }

        /// <summary>Sets the item's own metadata values (the CUSTOM_ALL list).</summary>
        public void SetCustom(XmlElement e, Dictionary<string, object> values)
        {
            XmlElement custom = (XmlElement)e.SelectSingleNode("custom");
            if (custom == null) custom = (XmlElement)e.AppendChild(doc.CreateElement("custom"));
            foreach (KeyValuePair<string, object> p in values) Set(custom, p.Key, p.Value);
        }

        XmlElement NewValue(string name, object value)
        {
            XmlElement v = doc.CreateElement(value is XmlElement ? "ref" : value is List<XmlElement> ? "refs" : "v");
            v.SetAttribute("n", name);
            if (value is XmlElement) v.SetAttribute("ids", Id((XmlElement)value).ToString());
            else if (value is List<XmlElement>) v.SetAttribute("ids", string.Join(" ", ((List<XmlElement>)value).ConvertAll(i => Id(i).ToString()).ToArray()));
            else
            {
                string t = Soap.XsdType(value).Substring(4);
                if (t != "string") v.SetAttribute("t", t);
                v.InnerText = value is bool ? ((bool)value ? "true" : "false")
                    : value is DateTime ? XmlConvert.ToString((DateTime)value, XmlDateTimeSerializationMode.RoundtripKind)
                    : Convert.ToString(value, CultureInfo.InvariantCulture);
            }
            return v;
        }
    }
}
