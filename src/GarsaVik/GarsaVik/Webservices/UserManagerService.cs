/*
 * Client proxy for the user-manager SOAP endpoint, covering user lookup, user and domain-default
 * preferences, user searches and preference provisioning, plus the Preference record these calls
 * exchange. UserManagerService builds on SoapHttpClientProtocol in the same way as the search
 * client. Each operation packs its arguments, in order, into an object array for Invoke, or for
 * BeginInvoke and EndInvoke in the asynchronous pair, and casts results[0] to the declared return
 * type. Unlike that client, it overrides GetWebRequest so that every HTTP request goes out without
 * keep-alive.
 */
namespace GarsaVik.Webservices {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="UserManagerSoapBinding", Namespace="http://xmlns.oracle.com/content/ws")]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValueSet))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(AttributeRequest))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkException))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkExceptionEntry))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValue))]
    public class UserManagerService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        /// <remarks/>
        public UserManagerService(string strURL) {
            // Only the endpoint is set here; cookies, proxy and credentials must be assigned by
            // whoever creates the client.
            this.Url = strURL;
        }

        /// <summary>
        /// The base class calls this for every request, synchronous or asynchronous, so the
        /// keep-alive setting below applies to all operations of this client.
        /// </summary>
        protected override System.Net.WebRequest GetWebRequest(Uri uri)
        {
            // The cast assumes an http or https endpoint. For other schemes the base request is
            // not an HttpWebRequest, and the cast throws InvalidCastException.
            System.Net.HttpWebRequest webReq = (System.Net.HttpWebRequest)base.GetWebRequest(uri);
            // With KeepAlive false, the request asks for the connection to be closed after the
            // reply, so each call opens a fresh connection instead of reusing a pooled one.
            webReq.KeepAlive = false;
            return webReq;
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        public void setDomainDefaultUserPreferences(Preference[] values) {
            // This operation returns nothing, so Invoke's result is ignored, and a SOAP fault from
            // the server surfaces as a SoapException.
            this.Invoke("setDomainDefaultUserPreferences", new object[] {
                        values});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginsetDomainDefaultUserPreferences(Preference[] values, System.AsyncCallback callback, object asyncState) {
            // Pairs with EndsetDomainDefaultUserPreferences: the callback fires on completion, and
            // the returned handle must be passed to that End method.
            return this.BeginInvoke("setDomainDefaultUserPreferences", new object[] {
                        values}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndsetDomainDefaultUserPreferences(System.IAsyncResult asyncResult) {
            // EndInvoke blocks until the call completes and rethrows its failure. For void
            // operations this is the only place an error from the asynchronous call appears.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        public void setDomainDefaultUserPreference(Preference value) {
            // Single-preference form of the call above; the value is wrapped in a one-element
            // argument array.
            this.Invoke("setDomainDefaultUserPreference", new object[] {
                        value});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginsetDomainDefaultUserPreference(Preference value, System.AsyncCallback callback, object asyncState) {
            // The callback and state are handed to BeginInvoke unchanged; the state comes back
            // through the handle's AsyncState.
            return this.BeginInvoke("setDomainDefaultUserPreference", new object[] {
                        value}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndsetDomainDefaultUserPreference(System.IAsyncResult asyncResult) {
            // Must receive the handle returned by BeginsetDomainDefaultUserPreference, not one
            // from another operation.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getUserPreferenceReturn")]
        public Preference getUserPreference(string key, AttributeRequest[] attributes) {
            // key and attributes are sent by position in this order, and the single return value
            // arrives as results[0]. A null reply stays null through the cast.
            object[] results = this.Invoke("getUserPreference", new object[] {
                        key,
                        attributes});
            return ((Preference)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetUserPreference(string key, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Asynchronous form of getUserPreference; the Preference is obtained by passing the
            // handle to EndgetUserPreference.
            return this.BeginInvoke("getUserPreference", new object[] {
                        key,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Preference EndgetUserPreference(System.IAsyncResult asyncResult) {
            // Casts the first result element just as the synchronous method does, after EndInvoke
            // has waited for completion or rethrown.
            object[] results = this.EndInvoke(asyncResult);
            return ((Preference)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getDomainDefaultUserPreferenceReturn")]
        public Preference getDomainDefaultUserPreference(string key, AttributeRequest[] attributes) {
            // Same shape as getUserPreference but addresses the domain-wide default stored under
            // the key.
            object[] results = this.Invoke("getDomainDefaultUserPreference", new object[] {
                        key,
                        attributes});
            return ((Preference)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetDomainDefaultUserPreference(string key, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // The argument order matches getDomainDefaultUserPreference; only the operation name
            // differs from the per-user form.
            return this.BeginInvoke("getDomainDefaultUserPreference", new object[] {
                        key,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Preference EndgetDomainDefaultUserPreference(System.IAsyncResult asyncResult) {
            // Returns the domain-default Preference or rethrows the failure of the background
            // call.
            object[] results = this.EndInvoke(asyncResult);
            return ((Preference)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getDomainDefaultUserPreferencesReturn")]
        public Preference[] getDomainDefaultUserPreferences(string[] keys, AttributeRequest[] attributes) {
            // All keys go in one request and one array comes back. The cast returns whatever array
            // the server sent, with no check that it has one entry per key.
            object[] results = this.Invoke("getDomainDefaultUserPreferences", new object[] {
                        keys,
                        attributes});
            return ((Preference[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetDomainDefaultUserPreferences(string[] keys, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Batch form started in the background; the array is collected through
            // EndgetDomainDefaultUserPreferences.
            return this.BeginInvoke("getDomainDefaultUserPreferences", new object[] {
                        keys,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Preference[] EndgetDomainDefaultUserPreferences(System.IAsyncResult asyncResult) {
            // Waits for completion and casts results[0] to a Preference array, rethrowing any
            // failure first.
            object[] results = this.EndInvoke(asyncResult);
            return ((Preference[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getUserReturn")]
        public Item getUser(string name, AttributeRequest[] attributes) {
            // The user is looked up by name, and the reply is cast to the generic Item record,
            // whose requested attributes come back as name/value pairs.
            object[] results = this.Invoke("getUser", new object[] {
                        name,
                        attributes});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetUser(string name, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Asynchronous user lookup; name and attributes keep the same order as in getUser.
            return this.BeginInvoke("getUser", new object[] {
                        name,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item EndgetUser(System.IAsyncResult asyncResult) {
            // Returns the Item produced by the background getUser call.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        public void setUserPreference(Preference pref) {
            // Sends one Preference for the calling user; nothing is returned, and faults arrive as
            // exceptions.
            this.Invoke("setUserPreference", new object[] {
                        pref});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginsetUserPreference(Preference pref, System.AsyncCallback callback, object asyncState) {
            // The callback receives the handle, which must then be passed to EndsetUserPreference.
            return this.BeginInvoke("setUserPreference", new object[] {
                        pref}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndsetUserPreference(System.IAsyncResult asyncResult) {
            // Blocks until the write finishes and rethrows its failure.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getUserPreferencesReturn")]
        public Preference[] getUserPreferences(string[] keys, AttributeRequest[] attributes) {
            // Batch read of the calling user's preferences. Like the domain-default batch, it
            // returns the server's array as is.
            object[] results = this.Invoke("getUserPreferences", new object[] {
                        keys,
                        attributes});
            return ((Preference[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetUserPreferences(string[] keys, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Starts the batch read; the array is collected through EndgetUserPreferences.
            return this.BeginInvoke("getUserPreferences", new object[] {
                        keys,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Preference[] EndgetUserPreferences(System.IAsyncResult asyncResult) {
            // Casts the first result element to a Preference array after waiting for completion.
            object[] results = this.EndInvoke(asyncResult);
            return ((Preference[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getUserPreferencesForUserReturn")]
        public Preference[] getUserPreferencesForUser(long userId, string[] keys, AttributeRequest[] attributes) {
            // userId goes first, ahead of keys and attributes. The array order must match the
            // parameter list, because Invoke maps arguments by position.
            object[] results = this.Invoke("getUserPreferencesForUser", new object[] {
                        userId,
                        keys,
                        attributes});
            return ((Preference[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetUserPreferencesForUser(long userId, string[] keys, AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Same three arguments in the same order, followed by the callback and state.
            return this.BeginInvoke("getUserPreferencesForUser", new object[] {
                        userId,
                        keys,
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Preference[] EndgetUserPreferencesForUser(System.IAsyncResult asyncResult) {
            // Returns the other user's preferences from the background call, or rethrows its
            // failure.
            object[] results = this.EndInvoke(asyncResult);
            return ((Preference[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        public void setUserPreferences(Preference[] prefs) {
            // Batch write of the calling user's preferences; the whole array is one argument.
            this.Invoke("setUserPreferences", new object[] {
                        prefs});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginsetUserPreferences(Preference[] prefs, System.AsyncCallback callback, object asyncState) {
            // Starts the batch write; completion and errors are observed only through
            // EndsetUserPreferences.
            return this.BeginInvoke("setUserPreferences", new object[] {
                        prefs}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndsetUserPreferences(System.IAsyncResult asyncResult) {
            // Waits for the batch write and rethrows any failure.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        public void setUserPreferencesForUser(long userId, Preference[] prefs) {
            // Writes preferences for the given user id; userId must stay first in the argument
            // array.
            this.Invoke("setUserPreferencesForUser", new object[] {
                        userId,
                        prefs});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginsetUserPreferencesForUser(long userId, Preference[] prefs, System.AsyncCallback callback, object asyncState) {
            // Asynchronous form of setUserPreferencesForUser with the same argument order.
            return this.BeginInvoke("setUserPreferencesForUser", new object[] {
                        userId,
                        prefs}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndsetUserPreferencesForUser(System.IAsyncResult asyncResult) {
            // Blocks until the write for that user completes.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("findCredentialManagerUsersReturn")]
        public NamedValueSet[] findCredentialManagerUsers(NamedValue[] searchOptions) {
            // Results come back as sets of name/value pairs, one set per returned entry, rather
            // than as Item records.
            object[] results = this.Invoke("findCredentialManagerUsers", new object[] {
                        searchOptions});
            return ((NamedValueSet[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginfindCredentialManagerUsers(NamedValue[] searchOptions, System.AsyncCallback callback, object asyncState) {
            // Starts the search; the sets are collected through EndfindCredentialManagerUsers.
            return this.BeginInvoke("findCredentialManagerUsers", new object[] {
                        searchOptions}, callback, asyncState);
        }
        
        /// <remarks/>
        public NamedValueSet[] EndfindCredentialManagerUsers(System.IAsyncResult asyncResult) {
            // Casts results[0] to a NamedValueSet array once the background call has finished.
            object[] results = this.EndInvoke(asyncResult);
            return ((NamedValueSet[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("findDomainUsersReturn")]
        public Item[] findDomainUsers(NamedValue[] options, AttributeRequest[] attrs) {
            // Unlike findCredentialManagerUsers, this search returns Item records and takes
            // attribute requests that select what each Item carries.
            object[] results = this.Invoke("findDomainUsers", new object[] {
                        options,
                        attrs});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginfindDomainUsers(NamedValue[] options, AttributeRequest[] attrs, System.AsyncCallback callback, object asyncState) {
            // options then attrs, as in the synchronous form.
            return this.BeginInvoke("findDomainUsers", new object[] {
                        options,
                        attrs}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndfindDomainUsers(System.IAsyncResult asyncResult) {
            // Returns the Item array or rethrows the failure of the background search.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content" +
            "/ws")]
        public void provisionUserPreferences(long userId) {
            // Overload taking a user id; it is invoked under its plain operation name.
            this.Invoke("provisionUserPreferences", new object[] {
                        userId});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginprovisionUserPreferences(long userId, System.AsyncCallback callback, object asyncState) {
            // Asynchronous form of the overload that takes a user id.
            return this.BeginInvoke("provisionUserPreferences", new object[] {
                        userId}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndprovisionUserPreferences(System.IAsyncResult asyncResult) {
            // Waits for provisioning of the given user to finish.
            this.EndInvoke(asyncResult);
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace = "http://xmlns.oracle.com/content/ws", ResponseNamespace = "http://xmlns.oracle.com/content" +
            "/ws")]
        [System.Web.Services.WebMethodAttribute(MessageName = "provisionUserPreferences1")]
        public void provisionUserPreferences()
        {
            // Both overloads share one C# name, so this parameterless one is registered under the
            // message name provisionUserPreferences1. Invoke, BeginInvoke and EndInvoke must use
            // that name to select it.
            this.Invoke("provisionUserPreferences1", new object[0]);
        }

        /// <remarks/>
        public System.IAsyncResult BeginprovisionUserPreferences1(System.AsyncCallback callback, object asyncState)
        {
            // Passes the suffixed message name, so the base class selects the parameterless
            // overload rather than the one taking a user id.
            return this.BeginInvoke("provisionUserPreferences1", new object[0], callback, asyncState);
        }

        /// <remarks/>
        public void EndprovisionUserPreferences1(System.IAsyncResult asyncResult)
        {
            // EndprovisionUserPreferences1 has the same signature as EndprovisionUserPreferences,
            // so the suffix is what keeps the two methods apart.
            this.EndInvoke(asyncResult);
        }
    }

    /// <summary>
    /// A NamedValue with an added locked flag, used by every preference operation above. SoapType
    /// maps it to the service's Preference type, so the flag is serialized along with the inherited
    /// name and value.
    /// </summary>
    [System.Xml.Serialization.SoapTypeAttribute("Preference", "http://xmlns.oracle.com/content/ws")]
    public class Preference : NamedValue {
        
        /// <summary>
        /// Sent and received with each preference; only the two-argument constructor assigns it
        /// explicitly.
        /// </summary>
        public bool locked;

        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to build instances when reading
        /// replies. locked then keeps its default of false.
        /// </summary>
        public Preference() {

        }

        /// <summary>
        /// Passes name and attrVal to the NamedValue constructor.
        /// </summary>
        public Preference(string name, object attrVal) : base(name, attrVal) {

            // Matches the field default, so preferences built with either constructor start
            // unlocked.
            locked = false;

        }
    }
}
