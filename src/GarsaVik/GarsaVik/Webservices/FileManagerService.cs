/*
 * Exposes a remote file-management SOAP endpoint as a typed .NET client. Each public operation
 * packs its arguments into an object array and passes it, with its own method name, to the
 * inherited Invoke or BeginInvoke. It then casts element zero of the returned array to the
 * declared result type. Every operation comes as a blocking method plus a Begin/End pair on the
 * IAsyncResult pattern, where End waits for the reply and unwraps it the same way. The only state
 * is the inherited Url, set by the constructor and replaceable through SetURL, and every HTTP
 * request built for it has keep-alive turned off.
 */
namespace GarsaVik.Webservices {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Net;
    using System.Web.Services.Protocols;
    using System.ComponentModel;
    using System.Web.Services;
    
    
    /// <summary>
    /// The debugger steps over these members. The binding attribute names the SOAP binding and XML
    /// namespace used by every operation below. Each SoapInclude entry registers a type with the
    /// SOAP-encoded serializer so it can be read or written where it is not a declared parameter or
    /// return type. A type added to these messages that travels only nested inside other values
    /// needs its own entry, or serialization fails at run time.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="FileManagerSoapBinding", Namespace="http://xmlns.oracle.com/content/ws")]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(AttributeRequest))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkException))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkExceptionEntry))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValueSet))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValue))]
    public class FileManagerService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// This is the only constructor, so a client cannot exist without an endpoint address. The
        /// value goes into the inherited Url, which Invoke and BeginInvoke read each time they
        /// build a request, and nothing here checks it for null or format.
        /// </summary>
        public FileManagerService(string strURL)
        {
            this.Url = strURL;
        }
        
        /// <summary>
        /// Repoints the same client instance at another endpoint. Calls made afterwards use the new
        /// address, while a request already created by an earlier Begin call keeps the address it
        /// was built with.
        /// </summary>
        public void SetURL(string strURL)
        {
            this.Url=strURL;
        }

        /// <summary>
        /// The base class calls this once per Invoke or BeginInvoke to create the outgoing request.
        /// The result is cast to HttpWebRequest, so Url must use an http or https scheme; any other
        /// scheme makes the cast throw InvalidCastException before anything is sent.
        /// </summary>
        protected override WebRequest GetWebRequest(Uri uri)
        {
            HttpWebRequest webRequest = (HttpWebRequest)base.GetWebRequest(uri);
            // With keep-alive off, each SOAP call uses its own connection, which is closed after
            // the reply instead of being returned to the pool. Every operation in the class goes
            // through this path.
            webRequest.KeepAlive = false;
            return webRequest;
        }

        /// <summary>
        /// RPC-style operation with an empty SOAPAction header. Request and response wrappers use
        /// the binding namespace, and the return element is read from copyReturn. The string given
        /// to Invoke must equal this C# method name because the base class finds the serialization
        /// metadata by that name. The object array must list the arguments in parameter order.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("copyReturn")]
        public Item[] copy(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs) {
            // Invoke blocks until the reply is parsed. A SOAP fault from the server surfaces as a
            // SoapException and a transport failure as a WebException, so no result is returned in
            // either case.
            object[] results = this.Invoke("copy", new object[] {
                        items,
                        workflowParams,
                        attrs});
            // The return value sits at index zero of the result array, and this operation declares
            // no out parameters after it. A nil return element comes back as a null array rather
            // than an empty one.
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Sends the same message as copy without blocking. The callback runs once the reply is in,
        /// and asyncState rides along on the returned IAsyncResult, which must later be passed to
        /// Endcopy.
        /// </summary>
        public System.IAsyncResult Begincopy(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("copy", new object[] {
                        items,
                        workflowParams,
                        attrs}, callback, asyncState);
        }
        
        /// <summary>
        /// Blocks if the call has not finished yet, then rethrows any fault or transport error
        /// raised while it ran; otherwise it casts element zero exactly as copy does.
        /// </summary>
        public Item[] Endcopy(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// No return element is declared, so the reply carries no value and Invoke's result array
        /// is ignored. Success is shown only by the absence of an exception.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        public void delete(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs) {
            // The argument layout matches copy and move, so the same three arrays can be reused
            // across these calls.
            this.Invoke("delete", new object[] {
                        items,
                        workflowParams,
                        attrs});
        }
        
        public System.IAsyncResult Begindelete(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("delete", new object[] {
                        items,
                        workflowParams,
                        attrs}, callback, asyncState);
        }
        
        /// <summary>
        /// Must still be called after Begindelete, because a server fault or transport failure is
        /// only reported here.
        /// </summary>
        public void Enddelete(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// Takes the path as a plain string and returns a bool read from the existsReturn element.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("existsReturn")]
        public bool exists(string absolutePath) {
            object[] results = this.Invoke("exists", new object[] {
                        absolutePath});
            // Unboxing to bool means a nil or missing return element makes this cast throw
            // NullReferenceException rather than yield false. Callers can only assume a definite
            // true or false after a normal return.
            return ((bool)(results[0]));
        }

        /// <summary>
        /// Same message as exists, sent without blocking; pair it with Endexists.
        /// </summary>
        public System.IAsyncResult Beginexists(string absolutePath, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("exists", new object[] {
                        absolutePath}, callback, asyncState);
        }

        /// <summary>
        /// Same unboxing as exists, so the same null-reply case throws here too, after any fault
        /// from the call is rethrown.
        /// </summary>
        public bool Endexists(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Single-document creation. docDef is one flat NamedValue array and the reply is cast to a
        /// single Item, whereas createDocuments takes one NamedValueSet per document and returns an
        /// array.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createDocumentReturn")]
        public Item createDocument(NamedValue[] docDef, NamedValue[] workflowParams, AttributeRequest[] attributes) {
            // The three arrays are serialized in this order. A null array is passed through as-is,
            // and what the server does with it is decided remotely.
            object[] results = this.Invoke("createDocument", new object[] {
                        docDef,
                        workflowParams,
                        attributes});
            return ((Item)(results[0]));
        }

        /// <summary>
        /// Non-blocking form of createDocument; the Item is only available from EndcreateDocument.
        /// </summary>
        public System.IAsyncResult BegincreateDocument(NamedValue[] docDef, NamedValue[] workflowParams, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("createDocument", new object[] {
                        docDef,
                        workflowParams,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Casts to a single Item, so a nil reply gives null rather than an exception.
        /// </summary>
        public Item EndcreateDocument(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }

        /// <summary>
        /// The long identifier is boxed into the argument array and serialized as a SOAP long. The
        /// reply is a single Item, unlike createFolders, which takes arrays of parents and
        /// definitions.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createFolderReturn")]
        public Item createFolder(long destFolderId, NamedValue[] attributes, AttributeRequest[] attrequest) {
            // Argument order must stay destFolderId, attributes, attrequest to match the parameter
            // order the serializer reads.
            object[] results = this.Invoke("createFolder", new object[] {
                        destFolderId,
                        attributes,
                        attrequest});
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of createFolder, finished by EndcreateFolder.
        /// </summary>
        public System.IAsyncResult BegincreateFolder(long destFolderId, NamedValue[] attributes, AttributeRequest[] attrequest, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("createFolder", new object[] {
                        destFolderId,
                        attributes,
                        attrequest}, callback, asyncState);
        }
        
        /// <summary>
        /// Waits for completion, rethrows any failure, then casts element zero to Item.
        /// </summary>
        public Item EndcreateFolder(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Same argument and reply shape as copy: identifiers plus two arrays in, an Item array
        /// out.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("moveReturn")]
        public Item[] move(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs) {
            // Invoke looks up the move metadata by this string, so it must stay equal to the
            // method name above.
            object[] results = this.Invoke("move", new object[] {
                        items,
                        workflowParams,
                        attrs});
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Non-blocking form of move; the IAsyncResult returned here is the only handle for
        /// Endmove.
        /// </summary>
        public System.IAsyncResult Beginmove(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("move", new object[] {
                        items,
                        workflowParams,
                        attrs}, callback, asyncState);
        }
        
        /// <summary>
        /// Casts element zero to Item[], giving null when the reply holds a nil array.
        /// </summary>
        public Item[] Endmove(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Unlike the other list operations, this returns NamedValueSet[] rather than Item[]. It
        /// takes two identifier arrays and one array of definitions.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getNameConflictResolutionOptionsReturn")]
        public NamedValueSet[] getNameConflictResolutionOptions(long[] sourceItems, long[] conflictItems, NamedValueSet[] defs) {
            // All three arrays go in by position, so swapping sourceItems and conflictItems at a
            // call site compiles but sends them in each other's place.
            object[] results = this.Invoke("getNameConflictResolutionOptions", new object[] {
                        sourceItems,
                        conflictItems,
                        defs});
            return ((NamedValueSet[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of getNameConflictResolutionOptions.
        /// </summary>
        public System.IAsyncResult BegingetNameConflictResolutionOptions(long[] sourceItems, long[] conflictItems, NamedValueSet[] defs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getNameConflictResolutionOptions", new object[] {
                        sourceItems,
                        conflictItems,
                        defs}, callback, asyncState);
        }
        
        /// <summary>
        /// Casts the reply to NamedValueSet[] after rethrowing any error from the call.
        /// </summary>
        public NamedValueSet[] EndgetNameConflictResolutionOptions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NamedValueSet[])(results[0]));
        }

        /// <summary>
        /// Batch form of createDocument: docDefs holds one NamedValueSet per document, while
        /// workflowParams and attributes are single arrays sent once for the whole request.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createDocumentsReturn")]
        public Item[] createDocuments(NamedValueSet[] docDefs, NamedValue[] workflowParams, AttributeRequest[] attributes) {
            // Operation name and argument order must match this method for the base class to
            // serialize the call.
            object[] results = this.Invoke("createDocuments", new object[] {
                        docDefs,
                        workflowParams,
                        attributes});
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of createDocuments.
        /// </summary>
        public System.IAsyncResult BegincreateDocuments(NamedValueSet[] docDefs, NamedValue[] workflowParams, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("createDocuments", new object[] {
                        docDefs,
                        workflowParams,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the created items as an array, or null if the reply element is nil.
        /// </summary>
        public Item[] EndcreateDocuments(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Sends a parent identifier and a candidate name and returns the bool from
        /// checkNameValidityReturn.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("checkNameValidityReturn")]
        public bool checkNameValidity(long parentId, string name) {
            object[] results = this.Invoke("checkNameValidity", new object[] {
                        parentId,
                        name});
            // As in exists, a nil return element makes this unboxing cast throw instead of
            // returning false.
            return ((bool)(results[0]));
        }

        /// <summary>
        /// Non-blocking form of checkNameValidity.
        /// </summary>
        public System.IAsyncResult BegincheckNameValidity(long parentId, string name, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("checkNameValidity", new object[] {
                        parentId,
                        name}, callback, asyncState);
        }

        /// <summary>
        /// Same bool unboxing as the blocking call, done after any fault is rethrown.
        /// </summary>
        public bool EndcheckNameValidity(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }

        /// <summary>
        /// Relative counterpart of exists: the path is sent together with a folder identifier
        /// rather than alone.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("existsRelativeReturn")]
        public bool existsRelative(long folderId, string relativePath) {
            object[] results = this.Invoke("existsRelative", new object[] {
                        folderId,
                        relativePath});
            // Unboxes the reply to bool, so a nil reply throws NullReferenceException.
            return ((bool)(results[0]));
        }

        /// <summary>
        /// Non-blocking form of existsRelative.
        /// </summary>
        public System.IAsyncResult BeginexistsRelative(long folderId, string relativePath, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("existsRelative", new object[] {
                        folderId,
                        relativePath}, callback, asyncState);
        }

        /// <summary>
        /// Waits for and unboxes the bool result, rethrowing any error from the call first.
        /// </summary>
        public bool EndexistsRelative(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }

        /// <summary>
        /// Sends a single path string with an AttributeRequest array and returns one Item.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("resolvePathReturn")]
        public Item resolvePath(string path, AttributeRequest[] attributes) {
            object[] results = this.Invoke("resolvePath", new object[] {
                        path,
                        attributes});
            // Cast to Item, so a nil reply comes back as null instead of throwing.
            return ((Item)(results[0]));
        }

        /// <summary>
        /// Non-blocking form of resolvePath.
        /// </summary>
        public System.IAsyncResult BeginresolvePath(string path, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("resolvePath", new object[] {
                        path,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes BeginresolvePath; the cast matches resolvePath.
        /// </summary>
        public Item EndresolvePath(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }

        /// <summary>
        /// Relative counterpart of resolvePath: the folder identifier is sent first, then the path
        /// and the attribute requests.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("resolveRelativePathReturn")]
        public Item resolveRelativePath(long folderId, string path, AttributeRequest[] attributes) {
            object[] results = this.Invoke("resolveRelativePath", new object[] {
                        folderId,
                        path,
                        attributes});
            // Returns the single Item at index zero, or null on a nil reply.
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of resolveRelativePath.
        /// </summary>
        public System.IAsyncResult BeginresolveRelativePath(long folderId, string path, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("resolveRelativePath", new object[] {
                        folderId,
                        path,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes BeginresolveRelativePath with the same cast to Item.
        /// </summary>
        public Item EndresolveRelativePath(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }

        /// <summary>
        /// Sends a folder identifier plus options and attribute requests, and reads an Item array
        /// back from listFolderReturn.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("listFolderReturn")]
        public Item[] listFolder(long id, NamedValue[] options, AttributeRequest[] attributes) {
            object[] results = this.Invoke("listFolder", new object[] {
                        id,
                        options,
                        attributes});
            // An absent or nil array in the reply gives null, so callers must check before
            // iterating.
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Non-blocking form of listFolder.
        /// </summary>
        public System.IAsyncResult BeginlistFolder(long id, NamedValue[] options, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("listFolder", new object[] {
                        id,
                        options,
                        attributes}, callback, asyncState);
        }

        /// <summary>
        /// Waits, rethrows any failure, then casts element zero to Item[].
        /// </summary>
        public Item[] EndlistFolder(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Batch form of createFolder: destFolders is an identifier array and attributes is a
        /// NamedValueSet array instead of a single long and NamedValue array.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createFoldersReturn")]
        public Item[] createFolders(long[] destFolders, NamedValueSet[] attributes, AttributeRequest[] attrequest) {
            // Arrays are passed as references and serialized as they stand when Invoke runs.
            object[] results = this.Invoke("createFolders", new object[] {
                        destFolders,
                        attributes,
                        attrequest});
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of createFolders.
        /// </summary>
        public System.IAsyncResult BegincreateFolders(long[] destFolders, NamedValueSet[] attributes, AttributeRequest[] attrequest, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("createFolders", new object[] {
                        destFolders,
                        attributes,
                        attrequest}, callback, asyncState);
        }

        /// <summary>
        /// Finishes BegincreateFolders and returns the Item array.
        /// </summary>
        public Item[] EndcreateFolders(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Single definition in, single Item out; createDocumentDefinitions is the batch
        /// counterpart that takes NamedValueSet[].
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createDocumentDefinitionReturn")]
        public Item createDocumentDefinition(NamedValue[] def, AttributeRequest[] attributes) {
            // Two arguments only, in the order def then attributes.
            object[] results = this.Invoke("createDocumentDefinition", new object[] {
                        def,
                        attributes});
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of createDocumentDefinition.
        /// </summary>
        public System.IAsyncResult BegincreateDocumentDefinition(NamedValue[] def, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("createDocumentDefinition", new object[] {
                        def,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Casts element zero to Item after waiting for the reply.
        /// </summary>
        public Item EndcreateDocumentDefinition(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }

        /// <summary>
        /// Batch form of createDocumentDefinition, returning an Item array.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createDocumentDefinitionsReturn")]
        public Item[] createDocumentDefinitions(NamedValueSet[] defs, AttributeRequest[] attributes) {
            object[] results = this.Invoke("createDocumentDefinitions", new object[] {
                        defs,
                        attributes});
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of createDocumentDefinitions.
        /// </summary>
        public System.IAsyncResult BegincreateDocumentDefinitions(NamedValueSet[] defs, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("createDocumentDefinitions", new object[] {
                        defs,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the batch call; a nil reply yields null.
        /// </summary>
        public Item[] EndcreateDocumentDefinitions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Sends a folder identifier plus one NamedValueSet per link, and returns an Item array.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("createLinksReturn")]
        public Item[] createLinks(long folderId, NamedValueSet[] linkDefs, AttributeRequest[] attributes) {
            object[] results = this.Invoke("createLinks", new object[] {
                        folderId,
                        linkDefs,
                        attributes});
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of createLinks.
        /// </summary>
        public System.IAsyncResult BegincreateLinks(long folderId, NamedValueSet[] linkDefs, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("createLinks", new object[] {
                        folderId,
                        linkDefs,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Waits for and casts the Item array from createLinksReturn.
        /// </summary>
        public Item[] EndcreateLinks(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Same shape as updateFolder and updateDocument: one identifier, a NamedValue array of
        /// changes and attribute requests, returning one Item.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateLinkReturn")]
        public Item updateLink(long linkId, NamedValue[] attrs, AttributeRequest[] attributes) {
            object[] results = this.Invoke("updateLink", new object[] {
                        linkId,
                        attrs,
                        attributes});
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of updateLink.
        /// </summary>
        public System.IAsyncResult BeginupdateLink(long linkId, NamedValue[] attrs, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("updateLink", new object[] {
                        linkId,
                        attrs,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes BeginupdateLink and casts the single Item.
        /// </summary>
        public Item EndupdateLink(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }

        /// <summary>
        /// Takes only a path string and returns a bool read from folderLinksExistReturn.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("folderLinksExistReturn")]
        public bool folderLinksExist(string path) {
            object[] results = this.Invoke("folderLinksExist", new object[] {
                        path});
            // Bool unboxing again: a nil reply throws here rather than returning false.
            return ((bool)(results[0]));
        }

        /// <summary>
        /// Non-blocking form of folderLinksExist.
        /// </summary>
        public System.IAsyncResult BeginfolderLinksExist(string path, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("folderLinksExist", new object[] {
                        path}, callback, asyncState);
        }

        /// <summary>
        /// Same unboxing rule as the blocking call.
        /// </summary>
        public bool EndfolderLinksExist(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }

        /// <summary>
        /// Sends the folder identifier, the NamedValue changes and the attribute requests in that
        /// order, and returns one Item.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateFolderReturn")]
        public Item updateFolder(long folderId, NamedValue[] attrs, AttributeRequest[] attributes) {
            object[] results = this.Invoke("updateFolder", new object[] {
                        folderId,
                        attrs,
                        attributes});
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of updateFolder.
        /// </summary>
        public System.IAsyncResult BeginupdateFolder(long folderId, NamedValue[] attrs, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("updateFolder", new object[] {
                        folderId,
                        attrs,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes BeginupdateFolder with a cast to Item.
        /// </summary>
        public Item EndupdateFolder(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }

        /// <summary>
        /// Single-document update; updateDocuments is the batch form that pairs an identifier array
        /// with a NamedValueSet array.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateDocumentReturn")]
        public Item updateDocument(long docId, NamedValue[] attrs, AttributeRequest[] attributes) {
            object[] results = this.Invoke("updateDocument", new object[] {
                        docId,
                        attrs,
                        attributes});
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of updateDocument.
        /// </summary>
        public System.IAsyncResult BeginupdateDocument(long docId, NamedValue[] attrs, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("updateDocument", new object[] {
                        docId,
                        attrs,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes BeginupdateDocument; the reply is one Item or null.
        /// </summary>
        public Item EndupdateDocument(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }

        /// <summary>
        /// Batch update: items and attrs are separate arrays sent side by side, and any pairing
        /// between their elements is decided by the server.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("updateDocumentsReturn")]
        public Item[] updateDocuments(long[] items, NamedValueSet[] attrs, AttributeRequest[] attributes) {
            object[] results = this.Invoke("updateDocuments", new object[] {
                        items,
                        attrs,
                        attributes});
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of updateDocuments.
        /// </summary>
        public System.IAsyncResult BeginupdateDocuments(long[] items, NamedValueSet[] attrs, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("updateDocuments", new object[] {
                        items,
                        attrs,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Casts the reply to Item[] after rethrowing any error.
        /// </summary>
        public Item[] EndupdateDocuments(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Parameterless operation returning a string array.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getSupportedLanguagesReturn")]
        public string[] getSupportedLanguages() {
            // An empty argument array, not null, is passed because the operation takes no
            // parameters.
            object[] results = this.Invoke("getSupportedLanguages", new object[0]);
            return ((string[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of getSupportedLanguages, also with an empty argument array.
        /// </summary>
        public System.IAsyncResult BegingetSupportedLanguages(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getSupportedLanguages", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string array from the reply, or null if it is nil.
        /// </summary>
        public string[] EndgetSupportedLanguages(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string[])(results[0]));
        }

        /// <summary>
        /// Parameterless, string-array result; same call pattern as getSupportedLanguages.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getSupportedCharsetsReturn")]
        public string[] getSupportedCharsets() {
            object[] results = this.Invoke("getSupportedCharsets", new object[0]);
            return ((string[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of getSupportedCharsets.
        /// </summary>
        public System.IAsyncResult BegingetSupportedCharsets(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getSupportedCharsets", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the call and casts element zero to string[].
        /// </summary>
        public string[] EndgetSupportedCharsets(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string[])(results[0]));
        }

        /// <summary>
        /// Parameterless; unlike getSupportedLanguages, the reply is cast to NamedValue[] instead
        /// of string[].
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getSupportedLanguageNamesReturn")]
        public NamedValue[] getSupportedLanguageNames() {
            object[] results = this.Invoke("getSupportedLanguageNames", new object[0]);
            return ((NamedValue[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of getSupportedLanguageNames.
        /// </summary>
        public System.IAsyncResult BegingetSupportedLanguageNames(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getSupportedLanguageNames", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Casts the reply to NamedValue[] after the call completes.
        /// </summary>
        public NamedValue[] EndgetSupportedLanguageNames(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NamedValue[])(results[0]));
        }

        /// <summary>
        /// Parameterless, NamedValue-array result, built like getSupportedLanguageNames.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getSupportedCharsetNamesReturn")]
        public NamedValue[] getSupportedCharsetNames() {
            object[] results = this.Invoke("getSupportedCharsetNames", new object[0]);
            return ((NamedValue[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of getSupportedCharsetNames.
        /// </summary>
        public System.IAsyncResult BegingetSupportedCharsetNames(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getSupportedCharsetNames", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the call and returns the NamedValue array, or null on a nil reply.
        /// </summary>
        public NamedValue[] EndgetSupportedCharsetNames(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NamedValue[])(results[0]));
        }

        /// <summary>
        /// Takes no identifier; only options and attribute requests are sent, and an Item array
        /// comes back.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getMostRecentDocumentsReturn")]
        public Item[] getMostRecentDocuments(NamedValue[] options, AttributeRequest[] attributes) {
            object[] results = this.Invoke("getMostRecentDocuments", new object[] {
                        options,
                        attributes});
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of getMostRecentDocuments.
        /// </summary>
        public System.IAsyncResult BegingetMostRecentDocuments(NamedValue[] options, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getMostRecentDocuments", new object[] {
                        options,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Waits for and casts the Item array.
        /// </summary>
        public Item[] EndgetMostRecentDocuments(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }

        /// <summary>
        /// Sends an identifier array and attribute requests and returns an Item array from
        /// uncompressReturn.
        /// </summary>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("uncompressReturn")]
        public Item[] uncompress(long[] items, AttributeRequest[] attributes) {
            object[] results = this.Invoke("uncompress", new object[] {
                        items,
                        attributes});
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of uncompress.
        /// </summary>
        public System.IAsyncResult Beginuncompress(long[] items, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("uncompress", new object[] {
                        items,
                        attributes}, callback, asyncState);
        }
        
        /// <summary>
        /// Last End method: it waits, rethrows any fault or transport error, and casts element zero
        /// to Item[] as the other array-returning operations do.
        /// </summary>
        public Item[] Enduncompress(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
    }
}
