/*
 * SOAP client for a questionnaire service covering question groups, questions and answers, all
 * exchanged as strings. GetRootId and GetGroups take a groups name, GetQuestions takes a group id,
 * GetAnswers takes a groups name plus a user id, and StoreAnswers takes a group id plus an answers
 * string. Three schema operations take no input at all. Every operation is a blocking call through
 * Invoke with a Begin/End pair beside it, and each result string is read from index 0 of the
 * results array.
 */
namespace RaltaZo.Quarilix.Questionnaire.BusinessFacade {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    
    
    [System.Web.Services.WebServiceBindingAttribute(Name="FacadeSoap", Namespace="http://tempuri.org/")]
    public class Facade : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// DebuggerStepThrough on each member makes the debugger step over these wrappers and stay
        /// in the caller's code.
        /// </summary>
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public Facade() {
            // Default endpoint of the questionnaire service. Set Url after construction to use
            // another host.
            this.Url = "http://localhost/QuarilixQuestionnaire/Questionnaire.asmx";
        }
        
        /// <summary>
        /// The action string and the name given to Invoke must both match the service's GetRootId
        /// operation, or the server will not route the request.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetRootId", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string GetRootId(string GroupsName) {
            // Invoke serialises GroupsName into the request body, blocks until the reply arrives,
            // and returns the reply parts as an array whose element 0 is the result.
            object[] results = this.Invoke("GetRootId", new object[] {
                        GroupsName});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form. It returns at once, runs the callback on completion, and carries
        /// asyncState through to the IAsyncResult.
        /// </summary>
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginGetRootId(string GroupsName, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetRootId", new object[] {
                        GroupsName}, callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndGetRootId(System.IAsyncResult asyncResult) {
            // Must receive the IAsyncResult from BeginGetRootId. EndInvoke waits for the reply if
            // needed and throws any SOAP fault the call produced.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Takes the same GroupsName input as GetRootId but calls the GetGroups operation.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetGroups", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string GetGroups(string GroupsName) {
            object[] results = this.Invoke("GetGroups", new object[] {
                        GroupsName});
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginGetGroups(string GroupsName, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetGroups", new object[] {
                        GroupsName}, callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndGetGroups(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// The first of three schema operations. None of them takes input, so the request wrapper
        /// is empty.
        /// </summary>
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetGroupsSchema", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetGroupsSchema() {
            // An empty array is passed rather than null, because Invoke expects one element per
            // parameter and this operation has none.
            object[] results = this.Invoke("GetGroupsSchema", new object[0]);
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginGetGroupsSchema(System.AsyncCallback callback, object asyncState) {
            // The asynchronous start uses the same empty argument array.
            return this.BeginInvoke("GetGroupsSchema", new object[0], callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndGetGroupsSchema(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Keyed by a single GroupId rather than by a groups name.
        /// </summary>
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetQuestions", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetQuestions(string GroupId) {
            object[] results = this.Invoke("GetQuestions", new object[] {
                        GroupId});
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginGetQuestions(string GroupId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetQuestions", new object[] {
                        GroupId}, callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndGetQuestions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetQuestionsSchema", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string GetQuestionsSchema() {
            object[] results = this.Invoke("GetQuestionsSchema", new object[0]);
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginGetQuestionsSchema(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetQuestionsSchema", new object[0], callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndGetQuestionsSchema(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// The only operation that takes a user id alongside the groups name.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAnswers", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string GetAnswers(string GroupsName, string UserId) {
            // Values are matched to message parts by position, so the array order must follow the
            // parameter list: GroupsName first, then UserId.
            object[] results = this.Invoke("GetAnswers", new object[] {
                        GroupsName,
                        UserId});
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginGetAnswers(string GroupsName, string UserId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAnswers", new object[] {
                        GroupsName,
                        UserId}, callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndGetAnswers(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Sends a group id and an answers string, and returns whatever string the service replies
        /// with.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/StoreAnswers", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string StoreAnswers(string GroupId, string Answers) {
            // GroupId comes before Answers, matching the parameter order the message parts are
            // built from.
            object[] results = this.Invoke("StoreAnswers", new object[] {
                        GroupId,
                        Answers});
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginStoreAnswers(string GroupId, string Answers, System.AsyncCallback callback, object asyncState) {
            // Swapping the two values here would send each under the other's element, just as it
            // would in the blocking form.
            return this.BeginInvoke("StoreAnswers", new object[] {
                        GroupId,
                        Answers}, callback, asyncState);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndStoreAnswers(System.IAsyncResult asyncResult) {
            // Only the string at index 0 is read, since the operation returns a single value.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Schema call for answers, following the same empty-argument pattern as GetGroupsSchema.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAnswersSchema", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string GetAnswersSchema() {
            object[] results = this.Invoke("GetAnswersSchema", new object[0]);
            return ((string)(results[0]));
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public System.IAsyncResult BeginGetAnswersSchema(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAnswersSchema", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Pairs with BeginGetAnswersSchema. The result string is the first and only entry of
        /// results.
        /// </summary>
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        public string EndGetAnswersSchema(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
    }
}
