/*
 * SOAP client for a matching service, bound to the #Quarilix namespace rather than the default
 * one. GetMatchingItems sends a criteria XML string and returns a string. GetProperties exchanges
 * two strings in both directions, sending the caller's current values and overwriting them with
 * the reply. Each operation also has a Begin/End pair for asynchronous calls over the same
 * message.
 */
namespace RaltaZo.Quarilix.Matching.BusinessFacade {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    
    
    /// <summary>
    /// The binding namespace "#Quarilix" must match the service exactly, or the SOAP action and
    /// body elements will not be recognised.
    /// </summary>
    [System.Web.Services.WebServiceBindingAttribute(Name="MatchServiceSoap", Namespace="#Quarilix")]
    public class MatchService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public MatchService() {
            // Default endpoint. Reassign Url before calling to target another server.
            this.Url = "http://localhost/QuarilixMatching/MatchService.asmx";
        }
        
        /// <summary>
        /// RequestNamespace and ResponseNamespace repeat #Quarilix so that the body's wrapper
        /// elements match the service's own.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("#Quarilix/GetMatchingItems", RequestNamespace="#Quarilix", ResponseNamespace="#Quarilix", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string GetMatchingItems(string xmlCriteria) {
            // Blocks until the reply arrives. The result string is the only entry and sits at
            // index 0.
            object[] results = this.Invoke("GetMatchingItems", new object[] {
                        xmlCriteria});
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginGetMatchingItems(string xmlCriteria, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetMatchingItems", new object[] {
                        xmlCriteria}, callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndGetMatchingItems(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("#Quarilix/GetProperties", RequestNamespace="#Quarilix", ResponseNamespace="#Quarilix", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void GetProperties(ref string xmlPropertySchema, ref string xmlPropertyRange) {
            // Both ref values travel in the request. The reply returns them in parameter order,
            // schema at index 0 and range at index 1, and these replace the caller's variables.
            object[] results = this.Invoke("GetProperties", new object[] {
                        xmlPropertySchema,
                        xmlPropertyRange});
            xmlPropertySchema = ((string)(results[0]));
            xmlPropertyRange = ((string)(results[1]));
        }
        
        /// <summary>
        /// The asynchronous form takes both values by value. Their updated contents come back only
        /// through the out parameters of EndGetProperties.
        /// </summary>
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginGetProperties(string xmlPropertySchema, string xmlPropertyRange, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetProperties", new object[] {
                        xmlPropertySchema,
                        xmlPropertyRange}, callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public void EndGetProperties(System.IAsyncResult asyncResult, out string xmlPropertySchema, out string xmlPropertyRange) {
            // Reads the results in the same order as the synchronous form. A fault from the call
            // surfaces here rather than in the Begin call.
            object[] results = this.EndInvoke(asyncResult);
            xmlPropertySchema = ((string)(results[0]));
            xmlPropertyRange = ((string)(results[1]));
        }
    }
}
