/*
 * Wraps a remote SOAP service in a typed client. Each public method packs its arguments into an
 * object array in signature order and passes it, with the operation name, to the inherited Invoke
 * or BeginInvoke. That call serializes an RPC-style request, posts it to Url and deserializes the
 * reply. Element 0 of the reply array is the operation's return value, cast to Item or Item[];
 * void operations discard the reply and report failures only as exceptions. Every operation has a
 * synchronous form and a Begin/End pair, and End must receive the IAsyncResult from the matching
 * Begin. The constructor sets Url, and every HTTP request is built through the GetWebRequest
 * override, which turns keep-alive off.
 */
namespace GarsaVik.Webservices {
    using System;
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    /// <summary>
    /// Stepping into any member of this class steps over it, so a debugging session moves straight
    /// from the caller to the returned value or thrown exception.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="RecordsManagerSoapBinding", Namespace="http://xmlns.oracle.com/content/ws")]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValueSet))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkException))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkExceptionEntry))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(AttributeRequest))]
    public class RecordsManagerService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// This is the only constructor, so every instance needs an endpoint address up front, and
        /// all operations go to it. GetWebRequest casts each request to HttpWebRequest, so the
        /// address must use the http or https scheme.
        /// </summary>
        public RecordsManagerService(string strURL) {
            this.Url = strURL;
        }

        /// <summary>
        /// The base class calls this for every outgoing message, synchronous or asynchronous, so
        /// the change made here applies to every operation in the class.
        /// </summary>
        protected override System.Net.WebRequest GetWebRequest(Uri uri)
        {
            // With any scheme other than http or https, the cast throws InvalidCastException here,
            // on the first call, not in the constructor.
            System.Net.HttpWebRequest Request = (System.Net.HttpWebRequest)base.GetWebRequest(uri);
            // With KeepAlive off, each request asks the server to close the connection after
            // replying, so every call opens a new connection and none is reused from the pool.
            // Removing this line lets calls share persistent connections again.
            Request.KeepAlive = false;
            // The object returned is the one the base class created, so everything it already
            // configured, such as timeout and credentials, still applies.
            return Request;
        }

        /// <summary>
        /// The empty first argument sends an empty SOAPAction header. RPC style wraps the
        /// parameters in an element named after the operation, and the return value is read from
        /// the element named getChildrenReturn.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getChildrenReturn")]
        public Item[] getChildren(long parentId, NamedValue[] def, AttributeRequest[] attributes) {
            // Invoke finds this method's metadata by the name string and maps array positions to
            // its parameters. The string must therefore equal the method name, and the order must
            // follow the signature. For example, getChildren(42, defs, reqs) sends 42, defs and
            // reqs in that order. A SOAP fault is thrown from here as a SoapException.
            object[] results = this.Invoke("getChildren", new object[] {
                        parentId,
                        def,
                        attributes});
            // results[0] holds the deserialized return value, and any out or ref values would
            // follow it; this operation has none. If results[0] is null, the cast yields null
            // rather than an empty array, so check for null before iterating.
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Starts the same request without blocking. The string names the synchronous method, so
        /// that method's attributes govern this call too. callback runs when the reply arrives, and
        /// asyncState is handed back through IAsyncResult.AsyncState.
        /// </summary>
        public System.IAsyncResult BegingetChildren(long parentId, NamedValue[] def, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getChildren", new object[] {
                        parentId,
                        def,
                        attributes}, callback, asyncState);
        }

        /// <summary>
        /// EndInvoke blocks until the reply has arrived, then rethrows any fault or transport error
        /// here rather than in Begin. It must get the IAsyncResult returned by BegingetChildren,
        /// and each Begin needs one End.
        /// </summary>
        public Item[] EndgetChildren(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        /// <summary>
        /// Uses the same RPC settings as every operation here. The returned value is looked up
        /// under the element name createExternalRecordsAgencyReturn.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createExternalRecordsAgencyReturn")]
        public Item createExternalRecordsAgency(NamedValue[] attrs, AttributeRequest[] attributes)
        {
            // Only two arguments are sent, attrs first. Unlike the create methods further down, no
            // parent id comes before them. results[0] is cast to a single Item, not an array.
            object[] results = this.Invoke("createExternalRecordsAgency", new object[] { attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BegincreateExternalRecordsAgency(NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            // This array must match the synchronous call's array in content and order, because
            // both resolve to the same method metadata.
            return this.BeginInvoke("createExternalRecordsAgency", new object[] { attrs, attributes }, callback, asyncState);
        }

        public Item EndcreateExternalRecordsAgency(IAsyncResult asyncResult)
        {
            // Rethrows any failure of the asynchronous request. Otherwise it returns the same
            // value the synchronous createExternalRecordsAgency would have returned.
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Has the same two-array shape as createExternalRecordsAgency; only the operation name and
        /// the return element differ.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createFilePlanReturn")]
        public Item createFilePlan(NamedValue[] attrs, AttributeRequest[] attributes)
        {
            // The array always has two entries, even when either argument is null, so positions
            // stay aligned with the parameters.
            object[] results = this.Invoke("createFilePlan", new object[] { attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BegincreateFilePlan(NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("createFilePlan", new object[] { attrs, attributes }, callback, asyncState);
        }

        public Item EndcreateFilePlan(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// The first part is a folder id and the second is the AttributeRequest array; no
        /// NamedValue array is sent.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getRequiredRecordCategoryReturn")]
        public Item getRequiredRecordCategory(long folderId, AttributeRequest[] requestedAttributes)
        {
            // folderId is a long, so ids beyond the int range are passed through unchanged as a
            // 64-bit value.
            object[] results = this.Invoke("getRequiredRecordCategory", new object[] { folderId, requestedAttributes });
            return (Item)results[0];
        }

        public IAsyncResult BegingetRequiredRecordCategory(long folderId, AttributeRequest[] requestedAttributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("getRequiredRecordCategory", new object[] { folderId, requestedAttributes }, callback, asyncState);
        }

        /// <summary>
        /// The cast mirrors the synchronous method. A reply that deserializes to something other
        /// than Item throws InvalidCastException here, after the network call has already finished.
        /// </summary>
        public Item EndgetRequiredRecordCategory(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// This is the first operation with three parts: a numeric id, then the NamedValue array,
        /// then the AttributeRequest array. Several create and update methods below share this
        /// shape.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createRecordSeriesReturn")]
        public Item createRecordSeries(long fileplanId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            // The order fileplanId, attrs, attributes must match the signature. A reordered array
            // is mapped to the wrong parameters and fails only when serialized.
            object[] results = this.Invoke("createRecordSeries", new object[] { fileplanId, attrs, attributes });
            return (Item)results[0];
        }

        /// <summary>
        /// callback usually runs on a thread other than the caller's. It should either call
        /// EndcreateRecordSeries itself or signal whichever thread will.
        /// </summary>
        public IAsyncResult BegincreateRecordSeries(long fileplanId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("createRecordSeries", new object[] { fileplanId, attrs, attributes }, callback, asyncState);
        }

        public Item EndcreateRecordSeries(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// createRecordCategory has the same parameter types as createRecordSeries and
        /// createRecordFolder. If the operation name string here were swapped for one of theirs,
        /// the request would still serialize and be sent with no local error, because the method
        /// named in the string decides what goes on the wire.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createRecordCategoryReturn")]
        public Item createRecordCategory(long parentId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            // parentId goes first, followed by the two arrays, exactly as in the signature.
            object[] results = this.Invoke("createRecordCategory", new object[] { parentId, attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BegincreateRecordCategory(long parentId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            // The name string must stay identical to the synchronous method's name; a typo fails
            // only at run time, when the metadata lookup runs.
            return this.BeginInvoke("createRecordCategory", new object[] { parentId, attrs, attributes }, callback, asyncState);
        }

        public Item EndcreateRecordCategory(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Lookups by name take a string in the middle position instead of a NamedValue array, and
        /// return a single Item.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getRecordSeriesReturn")]
        public Item getRecordSeries(long fileplanId, string rsname, AttributeRequest[] attributes)
        {
            // Sends fileplanId, rsname and attributes, with the name as a string part between the
            // id and the array.
            object[] results = this.Invoke("getRecordSeries", new object[] { fileplanId, rsname, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BegingetRecordSeries(long fileplanId, string rsname, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("getRecordSeries", new object[] { fileplanId, rsname, attributes }, callback, asyncState);
        }

        public Item EndgetRecordSeries(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Has the same shape as getRecordSeries (long id, string name, requested attributes); only
        /// the operation and return element names differ.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getRecordCategoryReturn")]
        public Item getRecordCategory(long parentId, string rcname, AttributeRequest[] attributes)
        {
            // parentId and rcname are sent in that order. Swapping the values would not compile,
            // because the types differ.
            object[] results = this.Invoke("getRecordCategory", new object[] { parentId, rcname, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BegingetRecordCategory(long parentId, string rcname, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("getRecordCategory", new object[] { parentId, rcname, attributes }, callback, asyncState);
        }

        public Item EndgetRecordCategory(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Follows the same long, string, array pattern as the two lookups above.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getRecordFolderReturn")]
        public Item getRecordFolder(long parentId, string rfname, AttributeRequest[] attributes)
        {
            // The reply's return element, getRecordFolderReturn, is deserialized into results[0]
            // and cast to Item.
            object[] results = this.Invoke("getRecordFolder", new object[] { parentId, rfname, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BegingetRecordFolder(long parentId, string rfname, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("getRecordFolder", new object[] { parentId, rfname, attributes }, callback, asyncState);
        }

        public Item EndgetRecordFolder(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// This is the only lookup here without a numeric id; the string comes first and the
        /// AttributeRequest array second.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getFilePlanReturn")]
        public Item getFilePlan(string fpname, AttributeRequest[] attributes)
        {
            // Sends two parts, fpname then attributes.
            object[] results = this.Invoke("getFilePlan", new object[] { fpname, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BegingetFilePlan(string fpname, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("getFilePlan", new object[] { fpname, attributes }, callback, asyncState);
        }

        public Item EndgetFilePlan(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Same shape as createRecordCategory. Only the operation name string decides which remote
        /// operation receives parentId, attrs and attributes.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createRecordFolderReturn")]
        public Item createRecordFolder(long parentId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            object[] results = this.Invoke("createRecordFolder", new object[] { parentId, attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BegincreateRecordFolder(long parentId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("createRecordFolder", new object[] { parentId, attrs, attributes }, callback, asyncState);
        }

        public Item EndcreateRecordFolder(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Takes two adjacent long ids, parentId then docId. Swapping the two compiles and is sent
        /// without any local error, so the argument order needs care at call sites.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("makeRecordReturn")]
        public Item makeRecord(long parentId, long docId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            // The four-element array mirrors the signature: parentId, docId, attrs, attributes.
            object[] results = this.Invoke("makeRecord", new object[] { parentId, docId, attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BeginmakeRecord(long parentId, long docId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("makeRecord", new object[] { parentId, docId, attrs, attributes }, callback, asyncState);
        }

        /// <summary>
        /// Like every End method, it must be called even when the result is not needed, or any
        /// failure of the request goes unobserved.
        /// </summary>
        public Item EndmakeRecord(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Has no return-element attribute because nothing is returned. The call completes normally
        /// only when the service replies without a fault.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void unRecordize(long parentId, long docId)
        {
            // The result of Invoke is discarded. The only outcomes are normal completion or an
            // exception.
            this.Invoke("unRecordize", new object[] { parentId, docId });
        }

        public IAsyncResult BeginunRecordize(long parentId, long docId, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("unRecordize", new object[] { parentId, docId }, callback, asyncState);
        }

        /// <summary>
        /// Nothing is returned, but EndInvoke still rethrows any failure, so this call is how a
        /// caller learns the request failed.
        /// </summary>
        public void EndunRecordize(IAsyncResult asyncResult)
        {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// The id is named fpId here and fileplanId elsewhere. Both are sent as the first part, a
        /// long.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateFilePlanReturn")]
        public Item updateFilePlan(long fpId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            // Sends fpId, attrs and attributes and returns the single Item read from
            // updateFilePlanReturn.
            object[] results = this.Invoke("updateFilePlan", new object[] { fpId, attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BeginupdateFilePlan(long fpId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("updateFilePlan", new object[] { fpId, attrs, attributes }, callback, asyncState);
        }

        public Item EndupdateFilePlan(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Follows the update pattern: id, NamedValue array, AttributeRequest array, single Item
        /// back.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateExternalRecordsAgencyReturn")]
        public Item updateExternalRecordsAgency(long agencyId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            object[] results = this.Invoke("updateExternalRecordsAgency", new object[] { agencyId, attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BeginupdateExternalRecordsAgency(long agencyId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("updateExternalRecordsAgency", new object[] { agencyId, attrs, attributes }, callback, asyncState);
        }

        public Item EndupdateExternalRecordsAgency(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Delete operations send only an id and return nothing, so the reply carries no value to
        /// cast.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void deleteExternalRecordsAgency(long agencyId)
        {
            // The one-element array still has to be an object array; the long is boxed into it.
            this.Invoke("deleteExternalRecordsAgency", new object[] { agencyId });
        }

        public IAsyncResult BegindeleteExternalRecordsAgency(long agencyId, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("deleteExternalRecordsAgency", new object[] { agencyId }, callback, asyncState);
        }

        public void EnddeleteExternalRecordsAgency(IAsyncResult asyncResult)
        {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// Has the same three-part update shape as updateFilePlan, with folderId first.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateRecordFolderReturn")]
        public Item updateRecordFolder(long folderId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            object[] results = this.Invoke("updateRecordFolder", new object[] { folderId, attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BeginupdateRecordFolder(long folderId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("updateRecordFolder", new object[] { folderId, attrs, attributes }, callback, asyncState);
        }

        public Item EndupdateRecordFolder(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Void delete taking folderId; a failure shows up only as an exception from Invoke.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void deleteRecordFolder(long folderId)
        {
            this.Invoke("deleteRecordFolder", new object[] { folderId });
        }

        public IAsyncResult BegindeleteRecordFolder(long folderId, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("deleteRecordFolder", new object[] { folderId }, callback, asyncState);
        }

        public void EnddeleteRecordFolder(IAsyncResult asyncResult)
        {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// List operations return Item[]; the element name listRecordFoldersReturn must match the
        /// reply for the array to be found.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("listRecordFoldersReturn")]
        public Item[] listRecordFolders(long parentId, NamedValue[] def, AttributeRequest[] attributeRequests)
        {
            // def and attributeRequests are separate arrays of different types, sent in that order
            // after parentId.
            object[] results = this.Invoke("listRecordFolders", new object[] { parentId, def, attributeRequests });
            return (Item[])results[0];
        }

        public IAsyncResult BeginlistRecordFolders(long parentId, NamedValue[] def, AttributeRequest[] attributeRequests, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("listRecordFolders", new object[] { parentId, def, attributeRequests }, callback, asyncState);
        }

        /// <summary>
        /// Returns the same array type as the synchronous form. A null result is returned as null,
        /// not as an empty array.
        /// </summary>
        public Item[] EndlistRecordFolders(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item[])results[0];
        }

        /// <summary>
        /// The update pattern again, keyed by rsId.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateRecordSeriesReturn")]
        public Item updateRecordSeries(long rsId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            object[] results = this.Invoke("updateRecordSeries", new object[] { rsId, attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BeginupdateRecordSeries(long rsId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("updateRecordSeries", new object[] { rsId, attrs, attributes }, callback, asyncState);
        }

        public Item EndupdateRecordSeries(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// The update pattern keyed by rcId, with the return element updateRecordCategoryReturn.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateRecordCategoryReturn")]
        public Item updateRecordCategory(long rcId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            object[] results = this.Invoke("updateRecordCategory", new object[] { rcId, attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BeginupdateRecordCategory(long rcId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("updateRecordCategory", new object[] { rcId, attrs, attributes }, callback, asyncState);
        }

        public Item EndupdateRecordCategory(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// The only list operation with no parent or plan id; it sends just the NamedValue array
        /// and the AttributeRequest array.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("listExternalRecordsAgenciesReturn")]
        public Item[] listExternalRecordsAgencies(NamedValue[] attr, AttributeRequest[] attributeRequests)
        {
            // The first part is the array named attr, then attributeRequests; results[0] is cast
            // to Item[].
            object[] results = this.Invoke("listExternalRecordsAgencies", new object[] { attr, attributeRequests });
            return (Item[])results[0];
        }

        public IAsyncResult BeginlistExternalRecordsAgencies(NamedValue[] attr, AttributeRequest[] attributeRequests, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("listExternalRecordsAgencies", new object[] { attr, attributeRequests }, callback, asyncState);
        }

        public Item[] EndlistExternalRecordsAgencies(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item[])results[0];
        }

        /// <summary>
        /// Like listExternalRecordsAgencies, it takes two arrays and no id, but under its own
        /// operation and return element names.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("listFilePlansReturn")]
        public Item[] listFilePlans(NamedValue[] def, AttributeRequest[] attreqs)
        {
            // Sends def then attreqs and casts the reply to Item[].
            object[] results = this.Invoke("listFilePlans", new object[] { def, attreqs });
            return (Item[])results[0];
        }

        public IAsyncResult BeginlistFilePlans(NamedValue[] def, AttributeRequest[] attreqs, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("listFilePlans", new object[] { def, attreqs }, callback, asyncState);
        }

        public Item[] EndlistFilePlans(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item[])results[0];
        }

        /// <summary>
        /// Lists take a leading id followed by the two arrays, here fileplanId, def and attreqs.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("listRecordSeriesReturn")]
        public Item[] listRecordSeries(long fileplanId, NamedValue[] def, AttributeRequest[] attreqs)
        {
            object[] results = this.Invoke("listRecordSeries", new object[] { fileplanId, def, attreqs });
            return (Item[])results[0];
        }

        public IAsyncResult BeginlistRecordSeries(long fileplanId, NamedValue[] def, AttributeRequest[] attreqs, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("listRecordSeries", new object[] { fileplanId, def, attreqs }, callback, asyncState);
        }

        public Item[] EndlistRecordSeries(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item[])results[0];
        }

        /// <summary>
        /// Same shape as listRecordSeries but keyed by parentId; the return element is
        /// listRecordCategoriesReturn.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("listRecordCategoriesReturn")]
        public Item[] listRecordCategories(long parentId, NamedValue[] def, AttributeRequest[] attreqs)
        {
            object[] results = this.Invoke("listRecordCategories", new object[] { parentId, def, attreqs });
            return (Item[])results[0];
        }

        public IAsyncResult BeginlistRecordCategories(long parentId, NamedValue[] def, AttributeRequest[] attreqs, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("listRecordCategories", new object[] { parentId, def, attreqs }, callback, asyncState);
        }

        public Item[] EndlistRecordCategories(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item[])results[0];
        }

        /// <summary>
        /// A void delete with a single long argument. End, if used, still has to be called to
        /// observe failures.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void deleteFilePlan(long fileplanId)
        {
            this.Invoke("deleteFilePlan", new object[] { fileplanId });
        }

        public IAsyncResult BegindeleteFilePlan(long fileplanId, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("deleteFilePlan", new object[] { fileplanId }, callback, asyncState);
        }

        public void EnddeleteFilePlan(IAsyncResult asyncResult)
        {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// A void delete keyed by rsId; its single-element array follows the same rules as the
        /// other deletes.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void deleteRecordSeries(long rsId)
        {
            this.Invoke("deleteRecordSeries", new object[] { rsId });
        }

        public IAsyncResult BegindeleteRecordSeries(long rsId, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("deleteRecordSeries", new object[] { rsId }, callback, asyncState);
        }

        public void EnddeleteRecordSeries(IAsyncResult asyncResult)
        {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// A void delete keyed by rcId.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void deleteRecordCategory(long rcId)
        {
            this.Invoke("deleteRecordCategory", new object[] { rcId });
        }

        public IAsyncResult BegindeleteRecordCategory(long rcId, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("deleteRecordCategory", new object[] { rcId }, callback, asyncState);
        }

        public void EnddeleteRecordCategory(IAsyncResult asyncResult)
        {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// A void operation taking only parentId; nothing comes back except a possible fault.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void queueRecordsInErrorForRetry(long parentId)
        {
            this.Invoke("queueRecordsInErrorForRetry", new object[] { parentId });
        }

        public IAsyncResult BeginqueueRecordsInErrorForRetry(long parentId, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("queueRecordsInErrorForRetry", new object[] { parentId }, callback, asyncState);
        }

        public void EndqueueRecordsInErrorForRetry(IAsyncResult asyncResult)
        {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// Takes recordId and the requested attributes and returns a single Item read from
        /// getRecordizedObjectReturn.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getRecordizedObjectReturn")]
        public Item getRecordizedObject(long recordId, AttributeRequest[] attributes)
        {
            // recordId goes first and attributes second, as in the signature.
            object[] results = this.Invoke("getRecordizedObject", new object[] { recordId, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BegingetRecordizedObject(long recordId, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("getRecordizedObject", new object[] { recordId, attributes }, callback, asyncState);
        }

        public Item EndgetRecordizedObject(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Like makeRecord, it takes two adjacent long ids, parentId then recordId, which compile
        /// in either order; only their positions tell the service which is which.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateRecordReturn")]
        public Item updateRecord(long parentId, long recordId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            // The four-element array keeps the signature order: parentId, recordId, attrs,
            // attributes.
            object[] results = this.Invoke("updateRecord", new object[] { parentId, recordId, attrs, attributes });
            return (Item)results[0];
        }

        public IAsyncResult BeginupdateRecord(long parentId, long recordId, NamedValue[] attrs, AttributeRequest[] attributes, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("updateRecord", new object[] { parentId, recordId, attrs, attributes }, callback, asyncState);
        }

        public Item EndupdateRecord(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// A void operation sending folderId and a NamedValue array named config; no
        /// AttributeRequest array is sent and nothing is returned.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void setRecordConfiguration(long folderId, NamedValue[] config)
        {
            // Two parts, folderId then config.
            this.Invoke("setRecordConfiguration", new object[] { folderId, config });
        }

        public IAsyncResult BeginsetRecordConfiguration(long folderId, NamedValue[] config, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("setRecordConfiguration", new object[] { folderId, config }, callback, asyncState);
        }

        public void EndsetRecordConfiguration(IAsyncResult asyncResult)
        {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// A void operation taking only folderId.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void removeRecordConfiguration(long folderId)
        {
            this.Invoke("removeRecordConfiguration", new object[] { folderId });
        }

        public IAsyncResult BeginremoveRecordConfiguration(long folderId, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("removeRecordConfiguration", new object[] { folderId }, callback, asyncState);
        }

        public void EndremoveRecordConfiguration(IAsyncResult asyncResult)
        {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// Unlike every other operation here, attributedef is a single NamedValue, not an array, so
        /// the second part is serialized as one value.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("addMetaDataAttributeReturn")]
        public Item addMetaDataAttribute(long categoryId, NamedValue attributedef, AttributeRequest[] attrrequest)
        {
            // categoryId, attributedef and attrrequest are sent in that order, and the Item comes
            // from addMetaDataAttributeReturn.
            object[] results = this.Invoke("addMetaDataAttribute", new object[] { categoryId, attributedef, attrrequest });
            return (Item)results[0];
        }

        public IAsyncResult BeginaddMetaDataAttribute(long categoryId, NamedValue attributedef, AttributeRequest[] attrrequest, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("addMetaDataAttribute", new object[] { categoryId, attributedef, attrrequest }, callback, asyncState);
        }

        public Item EndaddMetaDataAttribute(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// Also takes a single NamedValue, but keyed by attributeId rather than categoryId.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("modifyMetaDataAttributeReturn")]
        public Item modifyMetaDataAttribute(long attributeId, NamedValue attributedef, AttributeRequest[] attrrequest)
        {
            object[] results = this.Invoke("modifyMetaDataAttribute", new object[] { attributeId, attributedef, attrrequest });
            return (Item)results[0];
        }

        public IAsyncResult BeginmodifyMetaDataAttribute(long attributeId, NamedValue attributedef, AttributeRequest[] attrrequest, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("modifyMetaDataAttribute", new object[] { attributeId, attributedef, attrrequest }, callback, asyncState);
        }

        public Item EndmodifyMetaDataAttribute(IAsyncResult asyncResult)
        {
            object[] results = this.EndInvoke(asyncResult);
            return (Item)results[0];
        }

        /// <summary>
        /// A void operation taking only attributeId; it is the last operation in the class.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content/ws")]
        public void removeMetaDataAttribute(long attributeId)
        {
            this.Invoke("removeMetaDataAttribute", new object[] { attributeId });
        }

        public IAsyncResult BeginremoveMetaDataAttribute(long attributeId, AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("removeMetaDataAttribute", new object[] { attributeId }, callback, asyncState);
        }

        public void EndremoveMetaDataAttribute(IAsyncResult asyncResult)
        {
            // This discards nothing but still rethrows any failure of the asynchronous request, as
            // every End method does.
            this.EndInvoke(asyncResult);
        }


    }
}
