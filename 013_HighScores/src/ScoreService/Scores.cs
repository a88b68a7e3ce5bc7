/*
 * Acts as a SOAP client proxy for the score service, offering SetScore and GetScores. Each
 * operation has a synchronous method and a Begin/End pair, and all of them pass the operation name
 * and a positional argument array to the base class. The attributes set each call's SOAP action
 * and a document/literal wrapped message in the service namespace. The endpoint is fixed in the
 * constructor and can be changed through Url before a call.
 */
namespace HighScores.ScoreService 
{
    using System;
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.ComponentModel;
    using System.Data;
    
    
    /// <summary>
    /// Ties the proxy to the binding named ScoresSoap in the service's namespace.
    /// </summary>
    [System.Web.Services.WebServiceBindingAttribute(Name="ScoresSoap", Namespace="http://snakelab/")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class Scores : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        // The URL setting of the program's config file, read before the first proxy is made: under Mono the
        // web services base class switches the process to the web configuration, which hides it.
        static readonly string urlSetting = System.Configuration.ConfigurationManager.AppSettings["HighScores.ScoreService.Scores"];

        public Scores() {
            // The URL setting, else the default endpoint.
            this.Url = urlSetting != null ? urlSetting : "http://scoreserver.example/snakescores/default.asmx";
        }
        
        /// <summary>
        /// With the wrapped style, the five parameters travel as child elements of one element
        /// named after the operation.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://snakelab/SetScore", RequestNamespace="http://snakelab/", ResponseNamespace="http://snakelab/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void SetScore(string firstName, string lastName, string initials, int snakeLength, string delegateID) {
            // Invoke matches values to the parameters of the named method by position, so the
            // array order must follow the parameter list.
            this.Invoke("SetScore", new object[] {
                        firstName,
                        lastName,
                        initials,
                        snakeLength,
                        delegateID});
        }
        
        /// <summary>
        /// The base class finds the SOAP settings through the method name "SetScore", so this
        /// overload needs no attribute of its own.
        /// </summary>
        public System.IAsyncResult BeginSetScore(string firstName, string lastName, string initials, int snakeLength, string delegateID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SetScore", new object[] {
                        firstName,
                        lastName,
                        initials,
                        snakeLength,
                        delegateID}, callback, asyncState);
        }
        
        /// <summary>
        /// Takes the IAsyncResult returned by BeginSetScore and completes that call, raising any
        /// error the call produced.
        /// </summary>
        public void EndSetScore(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://snakelab/GetScores", RequestNamespace="http://snakelab/", ResponseNamespace="http://snakelab/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public DataSet GetScores() {
            // There are no arguments, and the first result element holds the method's return
            // value.
            object[] results = this.Invoke("GetScores", new object[0]);
            return ((DataSet)(results[0]));
        }
        
        public System.IAsyncResult BeginGetScores(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetScores", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Completes a BeginGetScores call and casts the first result to a DataSet, as GetScores
        /// does.
        /// </summary>
        public DataSet EndGetScores(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((DataSet)(results[0]));
        }
    }
}
