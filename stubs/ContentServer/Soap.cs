// Stand-in for the content server's SOAP endpoint (see Program.cs): reads the RPC/encoded
// requests the client's proxies send (hrefs to out-of-line arrays and structs) and writes answers
// and faults in the same encoding.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Xml;

namespace ContentServer
{
    /// <summary>A struct value of a SOAP type (Item, NamedValue, Preference, ...), fields in order.</summary>
    public class Struct
    {
        public string Type;
        public List<KeyValuePair<string, object>> Fields = new List<KeyValuePair<string, object>>();
        public Struct(string type) { Type = type; }
        public Struct Add(string name, object value) { Fields.Add(new KeyValuePair<string, object>(name, value)); return this; }
    }

    /// <summary>A typed array: element type name (tns:Item, xsd:long, ...) and its values.</summary>
    public class SoapArray
    {
        public string ElementType;
        public IList Values;
        public SoapArray(string elementType, IList values) { ElementType = elementType; Values = values; }
    }

    /// <summary>A fault the client reads as an FdkException (code, and entries with id and info).</summary>
    public class FdkFault : Exception
    {
        public string Code;
        public List<Struct> Entries;
        public FdkFault(string code, string message) : base(message) { Code = "ORACLE.FDK." + code; }
        public FdkFault Entry(string code, long id, params object[] info)
        {
            if (Entries == null) Entries = new List<Struct>();
            List<Struct> nv = new List<Struct>();
            for (int i = 0; i + 1 < info.Length; i += 2)
                nv.Add(new Struct("NamedValue").Add("name", info[i]).Add("value", info[i + 1]));
            Entries.Add(new Struct("FdkExceptionEntry").Add("info", new SoapArray("a1:NamedValue", nv))
                .Add("detailedErrorCode", "ORACLE.FDK." + code).Add("id", id).Add("errorCode", "ORACLE.FDK." + code)
                .Add("serverStackTraceId", ""));
            return this;
        }
    }

    public static class Soap
    {
        public const string TNS = "http://xmlns.oracle.com/content/ws";
        const string ENV = "http://schemas.xmlsoap.org/soap/envelope/";
        const string ENC = "http://schemas.xmlsoap.org/soap/encoding/";
        const string XSI = "http://www.w3.org/2001/XMLSchema-instance";
        const string XSD = "http://www.w3.org/2001/XMLSchema";
        // The client reads fault details with a SoapFormatter whose binder expects the service
        // namespace as the assembly name of a CLR type namespace.
        const string FAULT_NS = "http://schemas.microsoft.com/clr/assem/" + TNS;
        // It reads an array of arrays by its CLR type in the System namespace (sys:Int64[]).
        const string SYS = "http://schemas.microsoft.com/clr/ns/System";

        /// <summary>Method name and its parameters, hrefs resolved: structs become dictionaries,
        /// arrays lists, xsd values their .NET values.</summary>
        public static string ReadRequest(string xml, out Dictionary<string, object> args)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            XmlElement body = (XmlElement)doc.GetElementsByTagName("Body", ENV)[0];
            Dictionary<string, XmlElement> ids = new Dictionary<string, XmlElement>();
            XmlElement call = null;
            foreach (XmlNode n in body.ChildNodes)
            {
                XmlElement e = n as XmlElement;
                if (e == null) continue;
                if (e.HasAttribute("id")) ids[e.GetAttribute("id")] = e;
                else if (call == null) call = e;
            }
            args = new Dictionary<string, object>();
            foreach (XmlNode n in call.ChildNodes)
                if (n is XmlElement) args[n.LocalName] = Decode((XmlElement)n, ids);
            return call.LocalName;
        }

        static object Decode(XmlElement e, Dictionary<string, XmlElement> ids)
        {
            if (e.HasAttribute("href")) e = ids[e.GetAttribute("href").TrimStart('#')];
            if (e.GetAttribute("nil", XSI) == "true" || e.GetAttribute("null", XSI) == "1") return null;
            string type = e.GetAttribute("type", XSI);
            if (e.HasAttribute("arrayType", ENC) || (e.LocalName == "Array" && e.NamespaceURI == ENC))
            {
                List<object> list = new List<object>();
                foreach (XmlNode c in e.ChildNodes)
                    if (c is XmlElement) list.Add(Decode((XmlElement)c, ids));
                return list;
            }
            bool hasChildren = false;
            foreach (XmlNode c in e.ChildNodes) if (c is XmlElement) hasChildren = true;
            if (hasChildren || (type.Length > 0 && !type.StartsWith("xsd:")))
            {
                Dictionary<string, object> s = new Dictionary<string, object>();
                foreach (XmlNode c in e.ChildNodes)
                    if (c is XmlElement) s[c.LocalName] = Decode((XmlElement)c, ids);
                return s;
            }
            string t = e.InnerText;
            switch (type)
            {
                case "xsd:long": return long.Parse(t, CultureInfo.InvariantCulture);
                case "xsd:int": return int.Parse(t, CultureInfo.InvariantCulture);
                case "xsd:boolean": return t == "true" || t == "1";
                case "xsd:double": return double.Parse(t, CultureInfo.InvariantCulture);
                case "xsd:dateTime": return XmlConvert.ToDateTime(t, XmlDateTimeSerializationMode.RoundtripKind);
                default: return t;
            }
        }

        /// <summary>The answer of method: its return value (none for a void method).</summary>
        public static string Response(string method, object result, bool hasReturn)
        {
            Writer w = new Writer("tns", TNS);
            StringBuilder call = new StringBuilder("<tns:" + method + "Response>");
            if (hasReturn) call.Append(w.Value(method + "Return", result));
            call.Append("</tns:" + method + "Response>");
            return Envelope(call.ToString() + w.Pending(), " soap:encodingStyle=\"" + ENC + "\"");
        }

        public static string Fault(FdkFault f)
        {
            Writer w = new Writer("a1", FAULT_NS);
            Struct ex = new Struct("FdkException").Add("info", null)
                .Add("exceptionEntries", f.Entries == null ? null : new SoapArray("a1:FdkExceptionEntry", f.Entries))
                .Add("detailedErrorCode", f.Code).Add("errorCode", f.Code).Add("serverStackTraceId", "");
            string detail = w.Struct(ex, "ref-1") + w.Pending();
            return Envelope("<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" + Esc(f.Message)
                + "</faultstring><detail>" + detail + "</detail></soap:Fault>", "");
        }

        static string Envelope(string body, string bodyAttrs)
        {
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"" + ENV + "\" xmlns:soapenc=\"" + ENC
                + "\" xmlns:tns=\"" + TNS + "\" xmlns:xsi=\"" + XSI + "\" xmlns:xsd=\"" + XSD + "\"><soap:Body" + bodyAttrs + ">"
                + body + "</soap:Body></soap:Envelope>";
        }

        static string Esc(string s) { return System.Security.SecurityElement.Escape(s ?? ""); }

        /// <summary>Writes values with an xsi:type each; structs and arrays go out of line as
        /// multi-reference elements after the call, as the client writes them.</summary>
        class Writer
        {
            string prefix, ns;
            int next = 1;
            StringBuilder pending = new StringBuilder();
            public Writer(string prefix, string ns) { this.prefix = prefix; this.ns = ns; }

            string Decl { get { return " xmlns:" + prefix + "=\"" + ns + "\" xmlns:soapenc=\"" + ENC + "\" xmlns:xsi=\"" + XSI + "\" xmlns:xsd=\"" + XSD + "\""; } }

            public string Value(string name, object v)
            {
                if (v == null) return "<" + name + (prefix == "a1" ? " xsi:null=\"1\"" : " xsi:nil=\"true\"") + " />";
                if (v is Struct || v is SoapArray)
                {
                    // The client's SoapFormatter reads only "ref-<n>" ids.
                    string id = (prefix == "a1" ? "ref-" : "id") + (++next);
                    pending.Append(v is Struct ? Struct((Struct)v, id) : Array((SoapArray)v, id));
                    return "<" + name + " href=\"#" + id + "\" />";
                }
                return "<" + name + " xsi:type=\"" + XsdType(v) + "\">" + Text(v) + "</" + name + ">";
            }

            public string Struct(Struct s, string id)
            {
                StringBuilder b = new StringBuilder("<" + prefix + ":" + s.Type + " id=\"" + id + "\" xsi:type=\"" + prefix + ":" + s.Type + "\"" + Decl + ">");
                foreach (KeyValuePair<string, object> f in s.Fields) b.Append(Value(f.Key, f.Value));
                return b.Append("</" + prefix + ":" + s.Type + ">").ToString();
            }

            string Array(SoapArray a, string id)
            {
                string et = a.ElementType.Replace("tns:", prefix + ":");
                StringBuilder b = new StringBuilder("<soapenc:Array id=\"" + id + "\" soapenc:arrayType=\"" + et + "[" + a.Values.Count + "]\"" + Decl + " xmlns:sys=\"" + SYS + "\">");
                foreach (object v in a.Values) b.Append(Value("Item", v));
                return b.Append("</soapenc:Array>").ToString();
            }

            public string Pending() { return pending.ToString(); }
        }

        public static string XsdType(object v)
        {
            if (v is long) return "xsd:long";
            if (v is int) return "xsd:int";
            if (v is bool) return "xsd:boolean";
            if (v is double) return "xsd:double";
            if (v is DateTime) return "xsd:dateTime";
            return "xsd:string";
        }

        static string Text(object v)
        {
            if (v is bool) return (bool)v ? "true" : "false";
            if (v is DateTime) return XmlConvert.ToString((DateTime)v, XmlDateTimeSerializationMode.RoundtripKind);
            if (v is double) return ((double)v).ToString("R", CultureInfo.InvariantCulture);
            return Esc(Convert.ToString(v, CultureInfo.InvariantCulture));
        }
    }
}
