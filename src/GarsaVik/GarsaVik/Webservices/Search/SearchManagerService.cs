/*
 * Client proxy for the search-manager SOAP endpoint, together with the data types its messages
 * carry. SearchManagerService inherits HTTP transport and XML serialization from
 * SoapHttpClientProtocol. Each operation packs its arguments into an object array and passes it,
 * with the operation name, to Invoke, or to BeginInvoke and EndInvoke for the asynchronous pair.
 * It then casts the first element of the result array to the declared return type. The classes
 * after it are public-field records mapped to SOAP types by SoapType, and the SoapInclude list
 * registers the types that may appear where a field is typed only as object.
 */
namespace GarsaVik.Webservices.Search {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="SearchManagerSoapBinding", Namespace="http://xmlns.oracle.com/content/ws")]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(Item))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(AttributeRequest))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkException))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkExceptionEntry))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValue))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValueSet))]
    public class SearchManagerService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <remarks/>
        public SearchManagerService(string URL) {
            // Only the endpoint is set; timeout, credentials, cookies and proxy stay at the
            // base-class defaults unless the caller sets them.
            this.Url = URL;
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getPropertiesReturn")]
        public NamedValueSet[] getProperties() {
            // getProperties takes no arguments, so an empty array is sent. results[0] is the
            // single return value, and a null reply stays null through the cast.
            object[] results = this.Invoke("getProperties", new object[0]);
            return ((NamedValueSet[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetProperties(System.AsyncCallback callback, object asyncState) {
            // The call runs in the background and invokes callback when it completes. The returned
            // handle must be passed to EndgetProperties to collect the result.
            return this.BeginInvoke("getProperties", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public NamedValueSet[] EndgetProperties(System.IAsyncResult asyncResult) {
            // EndInvoke waits for the call to finish and rethrows any failure, so errors in the
            // asynchronous form surface here rather than in the Begin method.
            object[] results = this.EndInvoke(asyncResult);
            return ((NamedValueSet[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("searchReturn")]
        public NamedValue[] search(SearchExpression expr, NamedValue[] options, AttributeRequest[] attrReqs) {
            // Arguments are matched to the operation's parameters by position, so the order must
            // stay expr, options, attrReqs.
            object[] results = this.Invoke("search", new object[] {
                        expr,
                        options,
                        attrReqs});
            return ((NamedValue[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult Beginsearch(SearchExpression expr, NamedValue[] options, AttributeRequest[] attrReqs, System.AsyncCallback callback, object asyncState) {
            // Same argument order as search, followed by the callback and the caller's state
            // object, which comes back through the handle.
            return this.BeginInvoke("search", new object[] {
                        expr,
                        options,
                        attrReqs}, callback, asyncState);
        }
        
        /// <remarks/>
        public NamedValue[] Endsearch(System.IAsyncResult asyncResult) {
            // Returns the same array that search would have returned synchronously, or rethrows
            // the failure.
            object[] results = this.EndInvoke(asyncResult);
            return ((NamedValue[])(results[0]));
        }
    }
    
    /// <remarks/>
    [System.Xml.Serialization.SoapTypeAttribute("NamedValueSet", "http://xmlns.oracle.com/content/ws")]
    public class NamedValueSet {
        
        /// <remarks/>
        public NamedValue[] namedValues;
    }
    
    /// <remarks/>
    [System.Xml.Serialization.SoapTypeAttribute("NamedValue", "http://xmlns.oracle.com/content/ws")]
    public class NamedValue {
        
        /// <remarks/>
        public string name;
        
        /// <remarks/>
        public object value;
    }
    
    /// <remarks/>
    [System.Xml.Serialization.SoapTypeAttribute("Item", "http://xmlns.oracle.com/content/ws")]
    public class Item {
        
        /// <remarks/>
        public long id;
        
        /// <remarks/>
        public string name;
        
        /// <remarks/>
        public NamedValue[] requestedAttributes;
        
        /// <remarks/>
        public string type;
    }

    /// <remarks/>
    [System.Xml.Serialization.SoapTypeAttribute("AttributeRequest", "http://xmlns.oracle.com/content/ws")]
    public class AttributeRequest {
        
        /// <remarks/>
        public string attributeName;
        
        /// <remarks/>
        public AttributeRequest[] requestedAttributes;
    }

    /// <remarks/>
    [System.Xml.Serialization.SoapTypeAttribute("SearchExpression", "http://xmlns.oracle.com/content/ws")]
    public class SearchExpression {
        
        /// <remarks/>
        public object leftOperand;

        /// <remarks/>
        public string @operator;

        /// <remarks/>
        public object rightOperand;
    }

    /// <summary>
    /// Fault detail record with a top-level detailed and general error code, per-entry details that
    /// each carry their own id, extra name/value info and a server stack-trace id. It is registered
    /// through SoapInclude on the client so that the serializer can map it.
    /// </summary>
    [System.Xml.Serialization.SoapTypeAttribute("FdkException", "http://xmlns.oracle.com/content/ws")]
    public class FdkException {
        
        /// <remarks/>
        public string detailedErrorCode;
        
        /// <remarks/>
        public string errorCode;
        
        /// <remarks/>
        public FdkExceptionEntry[] exceptionEntries;
        
        /// <remarks/>
        public NamedValue[] info;
        
        /// <remarks/>
        public string serverStackTraceId;
    }

    /// <remarks/>
    [System.Xml.Serialization.SoapTypeAttribute("FdkExceptionEntry", "http://xmlns.oracle.com/content/ws")]
    public class FdkExceptionEntry {
        
        /// <remarks/>
        public string detailedErrorCode;
        
        /// <remarks/>
        public string errorCode;
        
        /// <remarks/>
        public long id;
        
        /// <remarks/>
        public NamedValue[] info;
        
        /// <remarks/>
        public string serverStackTraceId;
    }
}
