/*
 * Sends workflow requests to the workflow-manager SOAP endpoint: setting, reading, listing and
 * removing configurations for an id and operation, listing workflows, validating a parameter value
 * and fetching the request tied to a workflow process. Like the other proxies, it packs arguments
 * into a positional object array for Invoke or BeginInvoke and casts element 0 of the reply. Each
 * Begin call is paired with its End call. It overrides GetWebRequest as CommonManagerService does,
 * so each request goes over a connection that is closed afterwards.
 */
using System.Diagnostics;
using System.Xml.Serialization;
using System;
using System.Web.Services.Protocols;
using System.ComponentModel;
using System.Web.Services;
using GarsaVik.Helper;

namespace GarsaVik.Webservices
{
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="WorkflowManagerSoapBinding", Namespace="http://xmlns.oracle.com/content/ws")]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValueSet))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(AttributeRequest))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkException))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(FdkExceptionEntry))]
    [System.Xml.Serialization.SoapIncludeAttribute(typeof(NamedValue))]
    public class WorkflowManagerService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        /// <summary>
        /// Runs for every request built by a call; the cast holds only when Url uses http or https.
        /// </summary>
        protected override System.Net.WebRequest GetWebRequest(Uri uri)
        {
            System.Net.HttpWebRequest request = (System.Net.HttpWebRequest)base.GetWebRequest(uri);
            // Turning keep-alive off closes each connection after its response, so no request
            // reuses a pooled socket.
            request.KeepAlive = false;
            return request;
        }

        /// <summary>
        /// Sets the endpoint only; nothing is sent until an operation is called.
        /// </summary>
        public WorkflowManagerService(string strURL)
        {
            this.Url = strURL;
        }

        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        public void setWorkflowConfiguration(long id, string operation, NamedValue[] config) {
            // id, operation and config are sent in this order; the operation string is passed
            // through to the server unchanged.
            this.Invoke("setWorkflowConfiguration", new object[] {
                        id,
                        operation,
                        config});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginsetWorkflowConfiguration(long id, string operation, NamedValue[] config, System.AsyncCallback callback, object asyncState) {
            // Only the three arguments are sent; callback and asyncState stay on the client.
            return this.BeginInvoke("setWorkflowConfiguration", new object[] {
                        id,
                        operation,
                        config}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndsetWorkflowConfiguration(System.IAsyncResult asyncResult) {
            // Must be called to learn whether the begun set failed.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getWorkflowConfigurationReturn")]
        public Item getWorkflowConfiguration(long id, string operation, bool direct, AttributeRequest[] attrs) {
            // direct is sent as a boolean parameter between operation and attrs, so it must stay
            // third in this array.
            object[] results = this.Invoke("getWorkflowConfiguration", new object[] {
                        id,
                        operation,
                        direct,
                        attrs});
            // A null reply yields null; a reply of any other type throws InvalidCastException.
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetWorkflowConfiguration(long id, string operation, bool direct, AttributeRequest[] attrs, System.AsyncCallback callback, object asyncState) {
            // Keeps the four-argument order of getWorkflowConfiguration.
            return this.BeginInvoke("getWorkflowConfiguration", new object[] {
                        id,
                        operation,
                        direct,
                        attrs}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item EndgetWorkflowConfiguration(System.IAsyncResult asyncResult) {
            // Returns the configuration Item or rethrows the error from the begun request.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("listWorkflowsReturn")]
        public Item[] listWorkflows(AttributeRequest[] attributes) {
            // The only argument is the attribute request list; the reply is cast to an Item array.
            object[] results = this.Invoke("listWorkflows", new object[] {
                        attributes});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginlistWorkflows(AttributeRequest[] attributes, System.AsyncCallback callback, object asyncState) {
            // Begins listWorkflows with the attribute list and no other arguments.
            return this.BeginInvoke("listWorkflows", new object[] {
                        attributes}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndlistWorkflows(System.IAsyncResult asyncResult) {
            // Blocks until the begun list completes, then returns its items.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        public void removeWorkflowConfiguration(long id, string operation) {
            // Sends the id and operation pair and returns nothing, so failure shows only as an
            // exception.
            this.Invoke("removeWorkflowConfiguration", new object[] {
                        id,
                        operation});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginremoveWorkflowConfiguration(long id, string operation, System.AsyncCallback callback, object asyncState) {
            // Begins removeWorkflowConfiguration with the same id and operation pair.
            return this.BeginInvoke("removeWorkflowConfiguration", new object[] {
                        id,
                        operation}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndremoveWorkflowConfiguration(System.IAsyncResult asyncResult) {
            // Rethrows the failure of the begun removal, if any.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getWorkflowConfigurationsReturn")]
        public Item[] getWorkflowConfigurations(long id, AttributeRequest[] attrs) {
            // Sends the id and attrs with no operation string, and the reply is cast to an Item
            // array.
            object[] results = this.Invoke("getWorkflowConfigurations", new object[] {
                        id,
                        attrs});
            // A null reply passes through as null.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetWorkflowConfigurations(long id, AttributeRequest[] attrs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("getWorkflowConfigurations", new object[] {
                        id,
                        attrs}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndgetWorkflowConfigurations(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("validateWorkflowParameterValueReturn")]
        public string validateWorkflowParameterValue(long workflowId, string paramName, string value) {
            // All three parameters are sent in this order. The reply is a plain string, not an
            // Item, and its content is whatever the server returns.
            object[] results = this.Invoke("validateWorkflowParameterValue", new object[] {
                        workflowId,
                        paramName,
                        value});
            // A null string reply passes through; a non-string reply throws InvalidCastException.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginvalidateWorkflowParameterValue(long workflowId, string paramName, string value, System.AsyncCallback callback, object asyncState) {
            // Sends workflowId, paramName and value in the same order as the synchronous form.
            return this.BeginInvoke("validateWorkflowParameterValue", new object[] {
                        workflowId,
                        paramName,
                        value}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndvalidateWorkflowParameterValue(System.IAsyncResult asyncResult) {
            // Casts the finished reply to string the same way as validateWorkflowParameterValue.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace="http://xmlns.oracle.com/content/ws", ResponseNamespace="http://xmlns.oracle.com/content/ws")]
        [return: System.Xml.Serialization.SoapElementAttribute("getRequestForWorkflowProcessReturn")]
        public Item getRequestForWorkflowProcess(long workflowPid, AttributeRequest[] attrs) {
            // workflowPid and attrs are sent as two positional parameters, and the reply is cast
            // to a single Item.
            object[] results = this.Invoke("getRequestForWorkflowProcess", new object[] {
                        workflowPid,
                        attrs});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BegingetRequestForWorkflowProcess(long workflowPid, AttributeRequest[] attrs, System.AsyncCallback callback, object asyncState) {
            // Begins getRequestForWorkflowProcess with the same two arguments.
            return this.BeginInvoke("getRequestForWorkflowProcess", new object[] {
                        workflowPid,
                        attrs}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item EndgetRequestForWorkflowProcess(System.IAsyncResult asyncResult) {
            // Returns the Item from the begun request or rethrows its fault or transport error.
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
    }
}
