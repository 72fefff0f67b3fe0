/*
 * Calls the common-manager SOAP endpoint to fetch items by id and to get item invalidations. It
 * also defines the message types that this proxy and the version and workflow proxies in the same
 * namespace send and receive. Each call packs its arguments into an object array in declared order
 * and lets the SoapHttpClientProtocol base serialize them in RPC style to Url. It then casts the
 * first element of the reply back to the declared return type. Item, NamedValue, NamedValueSet,
 * AttributeRequest and the two exception types only hold fields; their map helpers pass their
 * arrays to ClientUtils.namedValuesToMap.
 */
using System.Diagnostics;
using System.Xml.Serialization;
using System;
using System.Web.Services.Protocols;
using System.ComponentModel;
using System.Web.Services;
using System.Collections.Specialized;



namespace GarsaVik.Webservices
{
    /// <summary>
    /// DebuggerStepThrough makes the debugger step over these methods. The SoapInclude list tells
    /// the serializer about these types so it can write and read them where a member is typed
    /// loosely, such as NamedValue.value, which is declared as object.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="CommonManagerSoapBinding", Namespace="http://xmlns.oracle.com/content/ws")]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValueSet))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkException))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkExceptionEntry))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValue))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(AttributeRequest))]
    public class CommonManagerService : System.Web.Services.Protocols.SoapHttpClientProtocol {

                /// <summary>
                /// Sets the endpoint that every later call is sent to. No request is made here, so
                /// a wrong or null address fails only when the first operation is called.
                /// </summary>
                public CommonManagerService(string strURL)
                {
                    this.Url = strURL;
                }


        /// <summary>
        /// Points an existing proxy at a new endpoint. Synchronous calls made after this go to
        /// strURL, so one instance can be reused across servers without being rebuilt.
        /// </summary>
        public void SetURL(string strURL)
        {
            this.Url = strURL;
        } 

        
/// <summary>
/// Every request the base class builds for a call, whether synchronous or Begin, passes through
/// here. The cast to HttpWebRequest holds only for http and https addresses, so Url must use one of
/// those schemes.
/// </summary>
protected override System.Net.WebRequest GetWebRequest(Uri uri)
{
     System.Net.HttpWebRequest request = (System.Net.HttpWebRequest)base.GetWebRequest(uri);
     // With keep-alive off, the connection closes after each response instead of going back to the
     // pool. No call reuses a socket left open by an earlier one, and each call pays for a new
     // connection.
     request.KeepAlive = false;
     return request;
}

        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getItemReturn")]
        public Item getItem(long id, AttributeRequest[] attributes) {
            // Invoke finds this method's SOAP metadata by the name string, so the string must
            // match the C# method name exactly. The array must list the arguments in the order
            // they are declared. A SOAP fault from the server surfaces here as a SoapException.
            object[] results = this.Invoke("getItem", new object[] {
                        id,
                        attributes});
            // The reply's return value sits at index 0. A null reply passes through as null, while
            // a value of any other type throws InvalidCastException.
            return ((Item)(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BegingetItem(long id, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Starts the same request without blocking. callback runs when the reply arrives, and
            // asyncState comes back through the returned IAsyncResult; neither one is sent to the
            // server.
            return this.BeginInvoke("getItem", new object[] {
                        id,
                        attributes}, callback, asyncState);
        }

        /// <remarks/>
        public Item EndgetItem(System.IAsyncResult asyncResult) {
            // Blocks until the request begun by BegingetItem completes. It then returns the item
            // or rethrows the fault or transport error that ended the request.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getItemsReturn")]
        public Item[] getItems(long[] ids, AttributeRequest[] attributes) {
            // ids is sent as one array parameter. The reply array is cast as a whole, so its
            // length and order are whatever the server returns, with no check against ids.
            object[] results = this.Invoke("getItems", new object[] {
                        ids,
                        attributes});
            return ((Item[])(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BegingetItems(long[] ids, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getItems", new object[] {
                        ids,
                        attributes}, callback, asyncState);
        }

        /// <remarks/>
        public Item[] EndgetItems(System.IAsyncResult asyncResult) {
            // Must receive the IAsyncResult from BegingetItems; passing one from a different Begin
            // call does not give this result.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getItemInvalidationsReturn")]
        public NamedValue[] getItemInvalidations(long[] addedIds, long[] removedIds, long[] setIds) {
            // The three id arrays are separate positional parameters. Swapping two of them in this
            // array would send each to the wrong slot with no error raised on the client.
            object[] results = this.Invoke("getItemInvalidations", new object[] {
                        addedIds,
                        removedIds,
                        setIds});
            return ((NamedValue[])(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BegingetItemInvalidations(long[] addedIds, long[] removedIds, long[] setIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getItemInvalidations", new object[] {
                        addedIds,
                        removedIds,
                        setIds}, callback, asyncState);
        }

        /// <remarks/>
        public NamedValue[] EndgetItemInvalidations(System.IAsyncResult asyncResult) {
            // Casts the finished reply the same way as the synchronous form, so a null reply gives
            // null here too.
            object[] results = this.EndInvoke(asyncResult);
            return ((NamedValue[])(results[0]));
        }
    }

/// <remarks/>
    [System.Xml.Serialization.SoapTypeAttribute("AttributeRequest", "http://xmlns.oracle.com/content/ws")]
    public class AttributeRequest {
        
        /// <remarks/>
        public AttributeRequest[] requestedAttributes;

        /// <remarks/>
        public string attributeName;

        /// <summary>
        /// The serializer needs this public parameterless constructor to rebuild instances from a
        /// reply, so it must stay when other constructors are added.
        /// </summary>
        public AttributeRequest ()
        {
            
        }

        public AttributeRequest (String attrName)
        {
            attributeName = attrName;
        }

        /// <summary>
        /// Builds a nested request: requestedAttributes holds child requests of the same type, so a
        /// request tree can go to any depth.
        /// </summary>
        public AttributeRequest (String attrName, AttributeRequest[] reqt)
        {
            attributeName = attrName;
            requestedAttributes = reqt;
        }

        public void setAttributeName ( String attrName)
        {
            attributeName = attrName;
        }

        public void setRequestedAttributes ( AttributeRequest[] reqAttr)
        {
            requestedAttributes = reqAttr;
        }
    }
    
    /// <remarks/>
    [System.Serializable()]
    [System.Xml.Serialization.SoapTypeAttribute("NamedValueSet", "http://xmlns.oracle.com/content/ws")]
    public class NamedValueSet {
        
        /// <remarks/>
        public NamedValue[] namedValues;

        /// <summary>
        /// Stores the caller's array reference as is, so later changes to that array show up in
        /// this set.
        /// </summary>
        public void setNamedValues ( NamedValue[] nv)
        {
            namedValues = nv;
        }

        public NamedValue[] getNamedValues( )
        {
            return namedValues;
        }
    }
    
    /// <remarks/>
    [System.Serializable()]
    [System.Xml.Serialization.SoapTypeAttribute("NamedValue", "http://xmlns.oracle.com/content/ws")]
    public class NamedValue {
        
        /// <remarks/>
        public string name;
        
        /// <remarks/>
        
        public object value;

        /// <summary>
        /// Parameterless constructor for the serializer; name and value stay null until they are
        /// set.
        /// </summary>
        public NamedValue()
        {
        }

        /// <summary>
        /// value takes any object, but on the wire it can only carry types the serializer knows,
        /// which includes the SoapInclude types listed on the proxy classes.
        /// </summary>
        public NamedValue ( String attrName, object attrVal)
        {
            name = attrName;
            value = attrVal;
        }

        public void setName( String strName)
        {
            name = strName;
        }

        public void setValue ( object objVal)
        {
            value = objVal;
        }

        public String getName()
        {
            return name;
        }

        public object getValue( )
        {
            return value;
        }
        
        /// <summary>
        /// Uses only nv, never this instance's own name or value, so every NamedValue gives the
        /// same map for the same array.
        /// </summary>
        public HybridDictionary namedValuesToMap (NamedValue[] nv)
        {
            return GarsaVik.Helper.ClientUtils.namedValuesToMap (nv);
        }
    }
    
/// <remarks/>
    [System.Serializable()]
    [System.Xml.Serialization.SoapTypeAttribute("FdkException", "http://xmlns.oracle.com/content/ws")]
    public class FdkException {
        
        /// <remarks/>
        public NamedValue[] info;
        
        /// <remarks/>
        public FdkExceptionEntry[] exceptionEntries;
        
        /// <remarks/>
        public string detailedErrorCode;
        
        /// <remarks/>
        public string errorCode;
        
        /// <remarks/>
        public string serverStackTraceId;

        /// <summary>
        /// The serializer fills every field of a fault detail after building the object through
        /// this constructor.
        /// </summary>
        public FdkException()
        {
        }
    }
    
    /// <remarks/>
    [System.Serializable()]
    [System.Xml.Serialization.SoapTypeAttribute("FdkExceptionEntry", "http://xmlns.oracle.com/content/ws")]
    public class FdkExceptionEntry {
        
        /// <remarks/>
        public NamedValue[] info;
        
        /// <remarks/>
        public string detailedErrorCode;
        
        /// <remarks/>
        public long id;
        
        /// <remarks/>
        public string errorCode;
        
        /// <remarks/>
        
        public string serverStackTraceId;

        /// <summary>
        /// Builds a lookup by name from info through ClientUtils, so a caller can read one entry of
        /// a fault detail without scanning the array.
        /// </summary>
        public HybridDictionary infoMap()
        {
            return GarsaVik.Helper.ClientUtils.namedValuesToMap(info);
        }               

        public long getId()
        {
            return id; 
        }

        /// <summary>
        /// Needed by the serializer in the same way as the constructor of FdkException.
        /// </summary>
        public FdkExceptionEntry()
        {
        }
    }
    
/// <remarks/>
    [System.Serializable()]
    [System.Xml.Serialization.SoapTypeAttribute("Item", "http://xmlns.oracle.com/content/ws")]
    public class Item {
        
        /// <remarks/>
        public NamedValue[] requestedAttributes;
        
        /// <remarks/>
        public string name;
        
        /// <remarks/>
        public string type;
        
        /// <remarks/>
        public long id;

        public void setName (String strName)
        {
            name = strName;
        }
                
        /// <summary>
        /// Replaces the whole attribute array; attributesMap reads whatever array is set at the
        /// time it is called.
        /// </summary>
        public void setRequestedAttributes ( NamedValue[] reqAttr)
        {
            requestedAttributes = reqAttr;
        }

        public String getName()
        {
            return name;
        }

        public NamedValue[] getRequestedAttributes()
        {
            return requestedAttributes;
        }

        public long getId ()
        {
            return id;
        }

        public String getType()
        {
            return type;
        }

        /// <summary>
        /// Builds a lookup by attribute name from requestedAttributes through ClientUtils. The map
        /// is rebuilt on each call and is not cached.
        /// </summary>
        public HybridDictionary attributesMap ()
        {
            return GarsaVik.Helper.ClientUtils.namedValuesToMap (requestedAttributes);
        }

    }
}
