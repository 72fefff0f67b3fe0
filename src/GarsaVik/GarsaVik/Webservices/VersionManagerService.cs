/*
 * Sends versioning operations to the version-manager SOAP endpoint: making documents versioned,
 * checkout, checkin, cancel, copy, move, update, list and delete of versions, and setting or
 * removing a folder's versioning configuration. Each operation comes as a blocking Invoke call
 * plus a Begin/End pair, and End must get the IAsyncResult that its Begin returned. Arguments go
 * out as a positional object array and replies are cast from element 0. It uses the types defined
 * alongside CommonManagerService. It does not override GetWebRequest, so its HTTP requests keep
 * the default keep-alive setting.
 */
using System.Diagnostics;
using System.Xml.Serialization;
using System;
using System.Web.Services.Protocols;
using System.ComponentModel;
using System.Web.Services;

namespace GarsaVik.Webservices
{
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "VersionManagerSoapBinding", Namespace = "http://xmlns.oracle.com/content/ws")]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(AttributeRequest))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValueSet))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkException))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkExceptionEntry))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValue))]
    public class VersionManagerService : System.Web.Services.Protocols.SoapHttpClientProtocol {

                /// <summary>
                /// Sets the endpoint for every call; nothing is sent until an operation runs. Url
                /// can still be changed later through the inherited property, since this class has
                /// no SetURL.
                /// </summary>
                public VersionManagerService(string strURL)
                {
                    this.Url = strURL;
                }
    
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        public void makeVersioned(long[] docIds) {
            // The operation has no return value, so the reply array from Invoke is dropped.
            // Success shows only as the absence of an exception, and a server fault surfaces as
            // SoapException.
            this.Invoke("makeVersioned", new object[] {
                        docIds});
        }

        /// <remarks/>
        public System.IAsyncResult BeginmakeVersioned(long[] docIds, System.AsyncCallback callback, object asyncState) {
            // EndmakeVersioned must still be called even though there is no result, because errors
            // from this request are rethrown there.
            return this.BeginInvoke("makeVersioned", new object[] {
                        docIds}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndmakeVersioned(System.IAsyncResult asyncResult) {
            // Blocks until the begun request ends and rethrows any fault or transport error it
            // raised.
            this.EndInvoke(asyncResult);
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("checkoutReturn")]
        public Item[] checkout(long[] items, string[] comments) {
            // items and comments go out as two separate array parameters. Nothing here checks that
            // their lengths match, so any pairing between them is left to the server.
            object[] results = this.Invoke("checkout", new object[] {
                        items,
                        comments});
            // A null reply yields null; a reply of any other type throws InvalidCastException.
            return ((Item[])(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult Begincheckout(long[] items, string[] comments, System.AsyncCallback callback, object asyncState) {
            // Takes the same arguments as checkout in the same order. callback and asyncState are
            // given to BeginInvoke and are not sent to the server.
            return this.BeginInvoke("checkout", new object[] {
                        items,
                        comments}, callback, asyncState);
        }

        /// <remarks/>
        public Item[] Endcheckout(System.IAsyncResult asyncResult) {
            // Returns the Item array for the begun checkout or rethrows the error that ended it.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("checkinReturn")]
        public Item[] checkin(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs, AttributeRequest[] attributes) {
            // The four arguments are positional, so items, workflowParams, attrs and attributes
            // must stay in this order. attrs is an array of NamedValueSet, which the SoapInclude
            // on the class lets the serializer write.
            object[] results = this.Invoke("checkin", new object[] {
                        items,
                        workflowParams,
                        attrs,
                        attributes});
            return ((Item[])(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult Begincheckin(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // The order of the array must match the synchronous checkin, because both calls use
            // the metadata of the checkin method.
            return this.BeginInvoke("checkin", new object[] {
                        items,
                        workflowParams,
                        attrs,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] Endcheckin(System.IAsyncResult asyncResult) {
            // Blocks until the checkin finishes and casts element 0 the same way as the
            // synchronous form.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        public void cancelCheckout(long[] items) {
            // Like makeVersioned, this sends only ids and returns nothing, so errors arrive only
            // as exceptions.
            this.Invoke("cancelCheckout", new object[] {
                        items});
        }
        
        /// <remarks/>
        public System.IAsyncResult BegincancelCheckout(long[] items, System.AsyncCallback callback, object asyncState) {
            // The returned IAsyncResult is the only handle for finishing this call through
            // EndcancelCheckout.
            return this.BeginInvoke("cancelCheckout", new object[] {
                        items}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndcancelCheckout(System.IAsyncResult asyncResult) {
            // Has no result to return, but it rethrows a failure of the begun cancel.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        public void deleteVersion(long versionId) {
            // versionId is a single long, not an array, so each request acts on one id and several
            // versions need one call each.
            this.Invoke("deleteVersion", new object[] {
                        versionId});
        }
        
        /// <remarks/>
        public System.IAsyncResult BegindeleteVersion(long versionId, System.AsyncCallback callback, object asyncState) {
            // Begins the same single-id request without blocking.
            return this.BeginInvoke("deleteVersion", new object[] {
                        versionId}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EnddeleteVersion(System.IAsyncResult asyncResult) {
            // Must be called to learn whether the delete failed.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("copyVersionReturn")]
        public Item copyVersion(long versionId, NamedValue[] attrs) {
            // copyVersion, copyToLatestVersion and moveVersion share one shape: a version id plus
            // NamedValue attrs, returning one Item. Only the name string chooses the server
            // operation, so copying a method with the wrong string silently runs a different
            // operation.
            object[] results = this.Invoke("copyVersion", new object[] {
                        versionId,
                        attrs});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegincopyVersion(long versionId, NamedValue[] attrs, System.AsyncCallback callback, object asyncState) {
            // Must pass the same name string as copyVersion, or the End call would cast a reply
            // from a different operation.
            return this.BeginInvoke("copyVersion", new object[] {
                        versionId,
                        attrs}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item EndcopyVersion(System.IAsyncResult asyncResult) {
            // A null reply yields null here, as in the synchronous form.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("copyToWorkingCopyReturn")]
        public Item copyToWorkingCopy(long versionId) {
            // Sends only the version id, with no attribute or AttributeRequest array, so this call
            // cannot pass options or choose what the returned Item carries.
            object[] results = this.Invoke("copyToWorkingCopy", new object[] {
                        versionId});
            return ((Item)(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BegincopyToWorkingCopy(long versionId, System.AsyncCallback callback, object asyncState) {
            // Begins copyToWorkingCopy with the single id.
            return this.BeginInvoke("copyToWorkingCopy", new object[] {
                        versionId}, callback, asyncState);
        }

        /// <remarks/>
        public Item EndcopyToWorkingCopy(System.IAsyncResult asyncResult) {
            // Returns the item, or rethrows the error from the begun request.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("copyToLatestVersionReturn")]
        public Item copyToLatestVersion(long versionId, NamedValue[] attrs) {
            // Same shape as copyVersion; the name string is the only difference on the wire.
            object[] results = this.Invoke("copyToLatestVersion", new object[] {
                        versionId,
                        attrs});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegincopyToLatestVersion(long versionId, NamedValue[] attrs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("copyToLatestVersion", new object[] {
                        versionId,
                        attrs}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item EndcopyToLatestVersion(System.IAsyncResult asyncResult) {
            // Casts element 0 of the finished reply to Item.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("moveVersionReturn")]
        public Item moveVersion(long versionId, NamedValue[] attrs) {
            // Same shape as copyVersion and copyToLatestVersion; a wrong name string here would
            // run one of those operations instead.
            object[] results = this.Invoke("moveVersion", new object[] {
                        versionId,
                        attrs});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginmoveVersion(long versionId, NamedValue[] attrs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("moveVersion", new object[] {
                        versionId,
                        attrs}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item EndmoveVersion(System.IAsyncResult asyncResult) {
            // Returns the Item from the begun move or rethrows its error.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        public void setVersioningConfiguration(long folderId, NamedValue[] config) {
            // folderId and config are sent in this order, and the call returns nothing.
            this.Invoke("setVersioningConfiguration", new object[] {
                        folderId,
                        config});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginsetVersioningConfiguration(long folderId, NamedValue[] config, System.AsyncCallback callback, object asyncState) {
            // callback and asyncState stay on the client; only folderId and config are sent.
            return this.BeginInvoke("setVersioningConfiguration", new object[] {
                        folderId,
                        config}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndsetVersioningConfiguration(System.IAsyncResult asyncResult) {
            // Rethrows a failure of the begun call; without this call the failure goes unnoticed.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        public void removeVersioningConfiguration(long folderId) {
            // Sends only the folder id, with no configuration, and returns nothing.
            this.Invoke("removeVersioningConfiguration", new object[] {
                        folderId});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginremoveVersioningConfiguration(long folderId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("removeVersioningConfiguration", new object[] {
                        folderId}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndremoveVersioningConfiguration(System.IAsyncResult asyncResult) {
            // Completes the begun removal and surfaces any error it raised.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("listVersionsReturn")]
        public Item[] listVersions(long id, NamedValue[] options, AttributeRequest[] attributes) {
            // The id, the NamedValue options and the AttributeRequest list are sent as three
            // positional parameters, and the reply is cast to an Item array.
            object[] results = this.Invoke("listVersions", new object[] {
                        id,
                        options,
                        attributes});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginlistVersions(long id, NamedValue[] options, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Must list id, options and attributes in the same order as listVersions.
            return this.BeginInvoke("listVersions", new object[] {
                        id,
                        options,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndlistVersions(System.IAsyncResult asyncResult) {
            // Returns the Item array from the begun list, or rethrows the error that ended it.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateVersionReturn")]
        public Item updateVersion(long id, NamedValue[] attrs, AttributeRequest[] attributes) {
            // attrs carries the values sent to the server and attributes chooses what comes back.
            // Both are arrays, and they must stay in this order in the object array.
            object[] results = this.Invoke("updateVersion", new object[] {
                        id,
                        attrs,
                        attributes});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginupdateVersion(long id, NamedValue[] attrs, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Begins updateVersion with the same three arguments in the same order.
            return this.BeginInvoke("updateVersion", new object[] {
                        id,
                        attrs,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item EndupdateVersion(System.IAsyncResult asyncResult) {
            // A null reply gives null; any reply type other than Item throws InvalidCastException.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("checkoutDocumentsReturn")]
        public Item[] checkoutDocuments(long[] items, string[] comments, NamedValue[] workflowParams, NamedValueSet[] attrs, AttributeRequest[] attributes) {
            // Takes five positional arguments, a superset of what checkout and checkin send
            // separately. Their order in this array must match the method's parameter list
            // exactly.
            object[] results = this.Invoke("checkoutDocuments", new object[] {
                        items,
                        comments,
                        workflowParams,
                        attrs,
                        attributes});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegincheckoutDocuments(long[] items, string[] comments, NamedValue[] workflowParams, NamedValueSet[] attrs, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Must keep the same five-argument order as checkoutDocuments, since both use that
            // method's metadata.
            return this.BeginInvoke("checkoutDocuments", new object[] {
                        items,
                        comments,
                        workflowParams,
                        attrs,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndcheckoutDocuments(System.IAsyncResult asyncResult) {
            // Returns the checked-out items or rethrows the error from the begun request.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
    }
 }
