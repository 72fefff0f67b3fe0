// Stand-in for the content server's web services (see Program.cs): the calls the client's file
// operations, data providers and dialogs make, performed on the Store. Where a folder's
// configuration asks for metadata or a workflow, a call without them fails with the fault the
// client resolves (MetadataRequired / MetadataAttributeRequired / WorkflowParameterPromptRequired)
// and the retry that carries them goes through.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Xml;

namespace ContentServer
{
    public class Services
    {
        readonly Store store;
        public Services(Store store) { this.store = store; }

        /// <summary>Performs method; returns its result, or NoReturn for a void method.</summary>
        public object Call(string method, Dictionary<string, object> a)
        {
            switch (method)
            {
                case "getItem": return store.Item(store.Get(L(a["id"])), Lst(a, "attributes"));
                case "getItems":
                    List<Struct> items = new List<Struct>();
                    foreach (object id in Lst(a, "ids")) items.Add(store.Item(store.Get(L(id)), Lst(a, "attributes")));
                    return new SoapArray("tns:Item", items);
                case "resolvePath":
                    XmlElement found = store.Resolve((string)a["path"]);
                    return found == null ? null : store.Item(found, Lst(a, "attributes"));
                case "copy": return CopyOrMove(a, true);
                case "move": return CopyOrMove(a, false);
                case "delete": Delete(a); return NoReturn;
                case "updateFolder": return Update(L(a["folderId"]), a);
                case "updateDocument": return Update(L(a["docId"]), a);
                case "createDocument": return CreateDocument(a);
                case "listFilePlans": return Items(store.All("FILE_PLAN"), Lst(a, "attreqs"));
                case "listRecordCategories":
                    return Items(Store.Children(store.Get(L(a["parentId"]))).FindAll(e => Store.Type(e) == "RECORD_CATEGORY"), Lst(a, "attreqs"));
                case "makeRecord": return MakeRecord(a);
                case "getWorkflowConfiguration":
                    XmlElement config = WorkflowConfiguration(store.Get(L(a["id"])), (string)a["operation"]);
                    return config == null ? null : store.Item(config, Lst(a, "attrs"));
                case "validateWorkflowParameterValue":
                    return ValidateParameter(L(a["workflowId"]), (string)a["paramName"], (string)a["value"]);
                case "getUserPreference":
                    object pref = store.Raw(User(store.UserName), (string)a["key"]);
                    return pref == null ? null : new Struct("Preference").Add("name", a["key"])
                        .Add("value", store.ToSoap(pref, Lst(a, "attributes"))).Add("locked", false);
                case "getUser": return store.Item(User((string)a["name"]), Lst(a, "attributes"));
                case "findDomainUsers": return FindUsers(Opts(Lst(a, "options")), Lst(a, "attrs"));
                case "search": return Search(a);
            }
            throw new FdkFault("OperationError", "Operation " + method + " is not supported here");
        }

        public static readonly object NoReturn = new object();

        static long L(object v) { return Convert.ToInt64(v, CultureInfo.InvariantCulture); }
        static IList Lst(Dictionary<string, object> a, string name) { object v; a.TryGetValue(name, out v); return v as IList; }

        /// <summary>NamedValue dictionaries as (name, value) pairs, in order; names may repeat.</summary>
        static List<KeyValuePair<string, object>> Opts(IList nvs)
        {
            List<KeyValuePair<string, object>> list = new List<KeyValuePair<string, object>>();
            if (nvs != null)
                foreach (Dictionary<string, object> nv in nvs)
                    list.Add(new KeyValuePair<string, object>((string)nv["name"], nv.ContainsKey("value") ? nv["value"] : null));
            return list;
        }

        static object Opt(List<KeyValuePair<string, object>> opts, string name)
        {
            foreach (KeyValuePair<string, object> p in opts) if (p.Key == name) return p.Value;
            return null;
        }

        SoapArray Items(List<XmlElement> list, IList attrs)
        {
            List<Struct> items = new List<Struct>();
            foreach (XmlElement e in list) items.Add(store.Item(e, attrs));
            return new SoapArray("tns:Item", items);
        }

        XmlElement User(string name)
        {
            XmlElement user = store.All("USER").Find(u => Store.Name(u) == name);
            if (user == null) throw new FdkFault("ItemNotFound", "No user " + name);
            return user;
        }

        XmlElement Folder(object id)
        {
            XmlElement folder = store.Get(L(id));
            if (Store.Type(folder) != "FOLDER") throw new FdkFault("UnexpectedItemType", Store.Name(folder) + " is not a folder");
            return folder;
        }

        void CheckName(XmlElement folder, string name, XmlElement self)
        {
            XmlElement other = Store.Child(folder, name);
            if (other != null && other != self) throw new FdkFault("ItemAlreadyExists", Store.PathOf(other) + " already exists");
        }

        SoapArray CopyOrMove(Dictionary<string, object> a, bool copy)
        {
            IList ids = Lst(a, "items"), sets = Lst(a, "attrs");
            List<XmlElement> done = new List<XmlElement>();
            for (int i = 0; i < ids.Count; i++)
            {
                XmlElement item = store.Get(L(ids[i]));
                List<KeyValuePair<string, object>> opts = sets == null ? Opts(null)
                    : Opts((IList)((Dictionary<string, object>)sets[Math.Min(i, sets.Count - 1)])["namedValues"]);
                XmlElement dest = Folder(Opt(opts, "OPT.DESTFOLDER") ?? Store.Id(Store.Parent(item)));
                string name = (string)Opt(opts, "NAME") ?? Store.Name(item);
                CheckName(dest, name, copy ? null : item);
                List<KeyValuePair<XmlElement, Dictionary<string, object>>> categories = CheckMetadata(item, dest, opts);
                XmlElement request = CheckWorkflow(dest, copy ? "COPYWORKFLOWCONFIGURATION" : "MOVEWORKFLOWCONFIGURATION", Lst(a, "workflowParams"), item);
                XmlElement target = copy ? store.CopyTo(item, dest) : item;
                if (!copy) dest.AppendChild(item);
                target.SetAttribute("name", name);
                Filed(request, target);
                Attach(target, categories);
                done.Add(target);
            }
            store.Save();
            return Items(done, null);
        }

        void Delete(Dictionary<string, object> a)
        {
            foreach (object id in Lst(a, "items"))
            {
                XmlElement item = store.Get(L(id));
                if ((L(store.Raw(item, "CAPABILITIES")) & Store.CAPABILITY_DELETE) == 0)
                    throw new FdkFault("AccessDenied", "Deleting " + Store.PathOf(item) + " is not allowed");
                Filed(CheckWorkflow(Store.Parent(item), "DELETEWORKFLOWCONFIGURATION", Lst(a, "workflowParams"), item), item);
                item.ParentNode.RemoveChild(item);
            }
            store.Save();
        }

        Struct Update(long id, Dictionary<string, object> a)
        {
            XmlElement item = store.Get(id);
            List<KeyValuePair<string, object>> opts = Opts(Lst(a, "attrs"));
            List<KeyValuePair<XmlElement, Dictionary<string, object>>> categories = Definitions(opts);
            foreach (KeyValuePair<string, object> p in opts)
            {
                if (p.Key == "NAME")
                {
                    CheckName(Store.Parent(item), (string)p.Value, item);
                    item.SetAttribute("name", (string)p.Value);
                }
                else if (p.Key == "OPT.USE_SAVED_DEFINITION")
                    store.Set(item, "SIZE", store.Raw(store.Get(L(p.Value)), "SIZE"));
                else if (!p.Key.StartsWith("OPT."))
                    store.Set(item, p.Key, p.Value);
            }
            Attach(item, categories);
            store.Save();
            return store.Item(item, Lst(a, "attributes"));
        }

        /// <summary>A new document from a saved definition (its name and size) in DESTFOLDER.</summary>
        Struct CreateDocument(Dictionary<string, object> a)
        {
            List<KeyValuePair<string, object>> opts = Opts(Lst(a, "docDef"));
            XmlElement def = Opt(opts, "OPT.USE_SAVED_DEFINITION") == null ? null : store.Get(L(Opt(opts, "OPT.USE_SAVED_DEFINITION")));
            if (Opt(opts, "OPT.DESTFOLDER") == null)
                throw new FdkFault("RequiredParameterMissing", "No destination folder");
            XmlElement dest = Folder(Opt(opts, "OPT.DESTFOLDER"));
            string name = (string)Opt(opts, "NAME") ?? (def == null ? null : Store.Name(def));
            if (name == null) throw new FdkFault("RequiredParameterMissing", "No document name");
            CheckName(dest, name, null);
            List<KeyValuePair<XmlElement, Dictionary<string, object>>> categories = CheckMetadata(null, dest, opts);
            XmlElement request = CheckWorkflow(dest, "CREATEDOCUMENTWORKFLOWCONFIGURATION", Lst(a, "workflowParams"), def);
            XmlElement doc = store.NewItem(dest, "DOCUMENT", name);
            Filed(request, doc);
            store.Set(doc, "SIZE", def == null ? 0L : store.Raw(def, "SIZE"));
            Attach(doc, categories);
            store.Save();
            return store.Item(doc, Lst(a, "attributes"));
        }

        Struct MakeRecord(Dictionary<string, object> a)
        {
            XmlElement category = store.Get(L(a["parentId"])), doc = store.Get(L(a["docId"]));
            if (true.Equals(store.Raw(doc, "IS_RECORD"))) throw new FdkFault("DocumentAlreadyRecord", Store.PathOf(doc) + " is a record already");
            Dictionary<string, object> values = new Dictionary<string, object>();
            foreach (KeyValuePair<string, object> p in Opts(Lst(a, "attrs"))) values[p.Key] = p.Value;
            List<long[]> missing = MissingAttributes(category, values, null);
            if (missing.Count > 0)
                throw new FdkFault("MetadataAttributeRequired", "The record category needs more values");
            store.Set(doc, "IS_RECORD", true);
            store.Set(doc, "RECORD_CATEGORY", category);
            store.Set(doc, "START_DATE", DateTime.UtcNow);
            store.SetCustom(doc, values);
            store.Save();
            return store.Item(doc, Lst(a, "attributes"));
        }

        // ---- metadata ----

        /// <summary>The categories an operation's options define: (class, attribute values).</summary>
        List<KeyValuePair<XmlElement, Dictionary<string, object>>> Definitions(List<KeyValuePair<string, object>> opts)
        {
            List<KeyValuePair<XmlElement, Dictionary<string, object>>> defs = new List<KeyValuePair<XmlElement, Dictionary<string, object>>>();
            foreach (KeyValuePair<string, object> p in opts)
            {
                if (p.Key != "OPT.CATEGORY_DEFINITION") continue;
                List<KeyValuePair<string, object>> def = Opts((IList)p.Value);
                Dictionary<string, object> values = new Dictionary<string, object>();
                foreach (KeyValuePair<string, object> v in Opts((IList)Opt(def, "OPT.CATEGORY_DEFINITION_ATTRIBUTES"))) values[v.Key] = v.Value;
                defs.Add(new KeyValuePair<XmlElement, Dictionary<string, object>>(store.Get(L(Opt(def, "OPT.CATEGORY_ID"))), values));
            }
            return defs;
        }

        /// <summary>Faults unless the item (or the new document) will carry every category the
        /// destination folder requires, with the required attributes set; returns the categories
        /// the options define.</summary>
        List<KeyValuePair<XmlElement, Dictionary<string, object>>> CheckMetadata(XmlElement item, XmlElement dest, List<KeyValuePair<string, object>> opts)
        {
            List<KeyValuePair<XmlElement, Dictionary<string, object>>> defs = Definitions(opts);
            XmlElement config = store.Raw(dest, "CATEGORY_CONFIGURATION") as XmlElement;
            List<XmlElement> required = config == null ? null : store.Raw(config, "REQUIRED_CATEGORIES") as List<XmlElement>;
            if (required == null) return defs;
            List<long> missingClasses = new List<long>();
            List<long[]> missingAttrs = new List<long[]>();
            foreach (XmlElement cls in required)
            {
                Dictionary<string, object> values = null;
                foreach (KeyValuePair<XmlElement, Dictionary<string, object>> d in defs) if (d.Key == cls) values = d.Value;
                if (values == null && item != null)
                    foreach (XmlElement cat in (store.Raw(item, "CATEGORIES") as List<XmlElement>) ?? new List<XmlElement>())
                        if (store.Raw(cat, "CATEGORY_CLASS_OBJECT") == cls) values = (Dictionary<string, object>)store.Raw(cat, "CUSTOM_ALL") ?? new Dictionary<string, object>();
                if (values == null) missingClasses.Add(Store.Id(cls));
                else missingAttrs.AddRange(MissingAttributes(cls, values, config));
            }
            long id = item == null ? -1 : Store.Id(item);
            if (missingClasses.Count > 0)
                throw new FdkFault("AggregateError", "Required metadata is missing").Entry("MetadataRequired", id,
                    "ECM.EXCEPTIONINFO.MissingMetaData", new SoapArray("xsd:long", missingClasses));
            if (missingAttrs.Count > 0)
                throw new FdkFault("AggregateError", "Required metadata attributes are missing").Entry("MetadataAttributeRequired", id,
                    "ECM.EXCEPTIONINFO.MissingMetaDataAttributes", new SoapArray("sys:Int64[]", missingAttrs.ConvertAll(m => new SoapArray("xsd:long", m))));
            return defs;
        }

        /// <summary>{class id, attribute id} of each required attribute (the class's flag, or the
        /// configuration's override) that has no value and no default.</summary>
        List<long[]> MissingAttributes(XmlElement cls, Dictionary<string, object> values, XmlElement config)
        {
            List<long[]> missing = new List<long[]>();
            foreach (XmlElement attr in (store.Raw(cls, "METADATA_ATTRIBUTES") as List<XmlElement>) ?? new List<XmlElement>())
            {
                bool req = true.Equals(store.Raw(attr, "ATTRIBUTE_REQUIRED"));
                object def = store.Raw(attr, "ATTRIBUTE_DEFAULT");
                foreach (XmlElement o in (config == null ? null : store.Raw(config, "ATTRIBUTE_OVERRIDES") as List<XmlElement>) ?? new List<XmlElement>())
                    if (store.Raw(o, "ATTRIBUTE_OVERRIDE_ATTRIBUTE") == attr && store.Raw(o, "ATTRIBUTE_OVERRIDE_CATEGORY_CLASS") == cls)
                    {
                        if (store.Raw(o, "ATTRIBUTE_OVERRIDE_REQUIRED") != null) req = true.Equals(store.Raw(o, "ATTRIBUTE_OVERRIDE_REQUIRED"));
                        if (true.Equals(store.Raw(o, "ATTRIBUTE_OVERRIDE_DEFAULT_SET"))) def = store.Raw(o, "ATTRIBUTE_OVERRIDE_DEFAULT");
                    }
                object v;
                values.TryGetValue((string)store.Raw(attr, "ATTRIBUTE_NAME"), out v);
                if (req && def == null && (v == null || "".Equals(v)))
                    missing.Add(new long[] { Store.Id(cls), Store.Id(attr) });
            }
            return missing;
        }

        /// <summary>Adds a category of each class, with its values, to the item's CATEGORIES.</summary>
        void Attach(XmlElement item, List<KeyValuePair<XmlElement, Dictionary<string, object>>> categories)
        {
            List<XmlElement> cats = (store.Raw(item, "CATEGORIES") as List<XmlElement>) ?? new List<XmlElement>();
            foreach (KeyValuePair<XmlElement, Dictionary<string, object>> c in categories)
            {
                XmlElement cat = cats.Find(x => store.Raw(x, "CATEGORY_CLASS_OBJECT") == c.Key);
                if (cat == null)
                {
                    cat = store.NewItem(null, "CATEGORY", Store.Name(c.Key));
                    store.Set(cat, "CATEGORY_CLASS_OBJECT", c.Key);
                    cats.Add(cat);
                }
                store.SetCustom(cat, c.Value);
            }
            store.Set(item, "CATEGORIES", cats.Count == 0 ? null : cats);
        }

        // ---- workflow ----

        /// <summary>The folder's configuration for operation, or the nearest one above it.</summary>
        XmlElement WorkflowConfiguration(XmlElement folder, string operation)
        {
            for (; folder != null; folder = Store.Parent(folder))
                foreach (XmlElement c in (store.Raw(folder, "WORKFLOW_CONFIGURATIONS") as List<XmlElement>) ?? new List<XmlElement>())
                    if ((string)store.Raw(c, "WORKFLOW_CONFIGURATION_OPERATION") == operation) return c;
            return null;
        }

        /// <summary>Faults when the folder's workflow for operation has parameters to ask for and
        /// none came, or a value is missing or invalid; otherwise files the workflow request
        /// (null when the folder has no workflow for operation).</summary>
        XmlElement CheckWorkflow(XmlElement folder, string operation, IList workflowParams, XmlElement target)
        {
            XmlElement config = WorkflowConfiguration(folder, operation);
            if (config == null) return null;
            List<XmlElement> parameters = (store.Raw(config, "WORKFLOW_CONFIGURATION_PARAMETERS") as List<XmlElement>) ?? new List<XmlElement>();
            if (workflowParams == null)
            {
                if (parameters.Exists(p => true.Equals(store.Raw(p, "WORKFLOW_PARAMETER_PROMPTED"))
                        || (true.Equals(store.Raw(p, "WORKFLOW_PARAMETER_REQUIRED")) && store.Raw(p, "WORKFLOW_PARAMETER_DEFAULT_VALUE") == null)))
                    throw new FdkFault("AggregateError", "The workflow needs parameters").Entry("WorkflowParameterPromptRequired",
                        target == null ? -1 : Store.Id(target), "ECM.EXCEPTIONINFO.ObjectId", Store.Id(config));
            }
            Dictionary<string, object> values = new Dictionary<string, object>();
            foreach (KeyValuePair<string, object> p in Opts(workflowParams)) values[p.Key] = p.Value;
            XmlElement workflow = (XmlElement)store.Raw(config, "WORKFLOW_CONFIGURATION_WORKFLOW");
            foreach (XmlElement p in parameters)
            {
                string name = (string)store.Raw(p, "WORKFLOW_PARAMETER_NAME");
                object v;
                if (!values.TryGetValue(name, out v) || v == null || "".Equals(v)) v = store.Raw(p, "WORKFLOW_PARAMETER_DEFAULT_VALUE");
                if (v == null && true.Equals(store.Raw(p, "WORKFLOW_PARAMETER_REQUIRED")))
                    throw new FdkFault("WorkflowParameterRequired", "Workflow parameter " + name + " is required");
                if (v == null || "".Equals(v)) values.Remove(name);
                else values[name] = ValidateParameter(Store.Id(workflow), name, Convert.ToString(v, CultureInfo.InvariantCulture));
            }
            XmlElement request = store.NewItem(null, "REQUEST", Store.Name(workflow));
            store.Set(request, "WORKFLOW_CONFIGURATION_OPERATION", operation);
            store.SetCustom(request, values);
            return request;
        }

        /// <summary>Notes on the workflow request the path of the item it is about.</summary>
        void Filed(XmlElement request, XmlElement target)
        {
            if (request != null) store.Set(request, "TARGET_PATH", Store.PathOf(target));
        }

        /// <summary>Checks value against the parameter's validator; returns it, or faults.</summary>
        string ValidateParameter(long workflowId, string paramName, string value)
        {
            XmlElement param = null;
            foreach (XmlElement c in store.All("WORKFLOW_CONFIGURATION"))
                if (store.Raw(c, "WORKFLOW_CONFIGURATION_WORKFLOW") is XmlElement && Store.Id((XmlElement)store.Raw(c, "WORKFLOW_CONFIGURATION_WORKFLOW")) == workflowId)
                    foreach (XmlElement p in (store.Raw(c, "WORKFLOW_CONFIGURATION_PARAMETERS") as List<XmlElement>) ?? new List<XmlElement>())
                        if ((string)store.Raw(p, "WORKFLOW_PARAMETER_NAME") == paramName) param = p;
            if (param == null) throw new FdkFault("WorkflowParameterInvalid", "No parameter " + paramName);
            long l; double d; DateTime t; bool b;
            bool ok;
            if (value.Length == 0 && !true.Equals(store.Raw(param, "WORKFLOW_PARAMETER_REQUIRED")))
                return value;
            switch ((string)store.Raw(param, "WORKFLOW_PARAMETER_VALIDATOR_NAME"))
            {
                case "NumberRangeValidator":
                    ok = long.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out l)
                        && (store.Raw(param, "MIN") == null || l >= L(store.Raw(param, "MIN")))
                        && (store.Raw(param, "MAX") == null || l <= L(store.Raw(param, "MAX")));
                    break;
                case "DecimalNumberRangeValidator": ok = double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out d); break;
                case "TimePeriodValidator": ok = Regex.IsMatch(value, "^[0-9]+ (Seconds|Hours|Days)$"); break;
                case "DateValidator": ok = DateTime.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, out t); break;
                case "BooleanValidator": ok = bool.TryParse(value, out b); break;
                case "UserValidator": ok = store.All("USER").Exists(u => Store.Name(u) == value); break;
                case "PathValidator": ok = store.Resolve(value.Replace('\\', '/')) != null; break;
                case "StringEnumerationValidator": ok = Array.IndexOf((string[])store.Raw(param, "ENUMERATION") ?? new string[0], value) >= 0; break;
                default: ok = true; break;
            }
            if (!ok) throw new FdkFault("WorkflowParameterValueInvalid", "'" + value + "' is not a valid value of " + paramName);
            return value;
        }

        // ---- users and search ----

        static Regex Wildcard(string pattern)
        {
            return new Regex("^" + Regex.Escape(pattern).Replace("\\*", ".*").Replace("\\?", ".") + "$", RegexOptions.IgnoreCase);
        }

        SoapArray FindUsers(List<KeyValuePair<string, object>> opts, IList attrs)
        {
            List<XmlElement> users = store.All("USER");
            foreach (KeyValuePair<string, object> o in opts)
            {
                if (o.Key.StartsWith("OPT.")) continue;
                Regex re = Wildcard(Convert.ToString(o.Value));
                users = users.FindAll(u => re.IsMatch(Convert.ToString(store.Raw(u, o.Key)) ?? ""));
            }
            string sort = (string)Opt(opts, "OPT.PRIMARY_SORT_ATTRIBUTE");
            if (sort != null)
            {
                users.Sort((x, y) => string.Compare(Convert.ToString(store.Raw(x, sort)), Convert.ToString(store.Raw(y, sort)), StringComparison.OrdinalIgnoreCase));
                if (false.Equals(Opt(opts, "OPT.PRIMARY_SORT_DIRECTION"))) users.Reverse();
            }
            return Items(users, attrs);
        }

        /// <summary>Documents under the restricting folders (and their subfolders when the search
        /// is multilevel) whose NAME matches the expression's wildcard pattern.</summary>
        object Search(Dictionary<string, object> a)
        {
            Dictionary<string, object> expr = (Dictionary<string, object>)a["expr"];
            List<KeyValuePair<string, object>> opts = Opts(Lst(a, "options"));
            Regex re = Wildcard((string)expr["rightOperand"]);
            bool deep = "TRUE".Equals(Convert.ToString(Opt(opts, "OPT.MULTILEVEL_FOLDER_RESTRICTION")), StringComparison.OrdinalIgnoreCase);
            List<XmlElement> hits = new List<XmlElement>();
            IList folders = Opt(opts, "OPT.FOLDER_RESTRICTION") as IList ?? new List<object> { Store.Id(store.Root) };
            foreach (object f in folders)
                foreach (XmlElement e in store.Get(L(f)).SelectNodes(deep ? ".//item" : "item"))
                    if (Store.Type(e) == "DOCUMENT" && re.IsMatch(Convert.ToString(store.Raw(e, (string)expr["leftOperand"])))) hits.Add(e);
            return new SoapArray("tns:NamedValue", new List<Struct> { Store.NamedValue("SEARCH_RESULTS", Items(hits, Lst(a, "attrReqs"))) });
        }
    }
}
