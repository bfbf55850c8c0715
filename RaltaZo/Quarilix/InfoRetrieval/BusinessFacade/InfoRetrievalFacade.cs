/*
 * SOAP client for a remote info-retrieval service with two operations, each taking a request XML
 * string and returning a string. Every operation comes in three forms: a blocking call through
 * Invoke, and a Begin/End pair over BeginInvoke and EndInvoke for asynchronous use. The End call
 * must receive the IAsyncResult that its Begin call returned.
 */
namespace RaltaZo.Quarilix.InfoRetrieval.BusinessFacade {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    
    
    [System.Web.Services.WebServiceBindingAttribute(Name="InfoRetrievalFacadeSoap", Namespace="http://tempuri.org/")]
    public class InfoRetrievalFacade : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public InfoRetrievalFacade() {
            // Default endpoint. Assign Url after construction to reach another server.
            this.Url = "http://localhost/QuarilixInfoRetrieval/InfoRetrievalFacade.asmx";
        }
        
        /// <summary>
        /// The SOAP action and the name passed to Invoke must both match the service's RetrieveInfo
        /// operation. Literal wrapped style puts the parameter inside an element named after the
        /// method.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RetrieveInfo", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string RetrieveInfo(string InfoRequestXML) {
            // Invoke sends the request and blocks until the reply arrives. The single returned
            // string sits at index 0 of results.
            object[] results = this.Invoke("RetrieveInfo", new object[] {
                        InfoRequestXML});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Starts the same call without blocking. The callback runs when the reply arrives, and
        /// asyncState is handed back on the IAsyncResult.
        /// </summary>
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginRetrieveInfo(string InfoRequestXML, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("RetrieveInfo", new object[] {
                        InfoRequestXML}, callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndRetrieveInfo(System.IAsyncResult asyncResult) {
            // EndInvoke waits if the call has not finished and throws any fault the call produced.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RetrieveSchema", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string RetrieveSchema(string InfoRequestXML) {
            // Same pattern as RetrieveInfo, but with the RetrieveSchema action and operation name.
            object[] results = this.Invoke("RetrieveSchema", new object[] {
                        InfoRequestXML});
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginRetrieveSchema(string InfoRequestXML, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("RetrieveSchema", new object[] {
                        InfoRequestXML}, callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndRetrieveSchema(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
    }
}
