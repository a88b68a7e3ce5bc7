/*
 * Calls a remote SOAP web method, GetAuthors, and returns its result as a DataSet, either
 * synchronously or through a Begin/End asynchronous pair. Each asynchronous call must be completed
 * by passing the IAsyncResult from BeginGetAuthors to EndGetAuthors.
 */
namespace PdaClient.PdaData {
    using System;
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using System.Data;


    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="PdaWSSoap", Namespace="http://www.pdaservice.example/PdaWS")]
    public class PdaWS : System.Web.Services.Protocols.SoapHttpClientProtocol {
        /// <remarks/>
        public PdaWS() {
            // Default endpoint; callers can assign Url before calling to target another server.
            this.Url = "http://localhost/PdaData/PdaWS.asmx";
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.pdaservice.example/PdaWS/GetAuthors", RequestNamespace="http://www.pdaservice.example/PdaWS", ResponseNamespace="http://www.pdaservice.example/PdaWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataSet GetAuthors() {
            // The web method takes no arguments, so an empty array is sent.
            object[] results = this.Invoke("GetAuthors", new object[0]);
            // The first element of the response array holds the method's return value.
            return ((System.Data.DataSet)(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BeginGetAuthors(System.AsyncCallback callback, object asyncState) {
            // Returns without waiting; the caller collects the DataSet through EndGetAuthors.
            return this.BeginInvoke("GetAuthors", new object[0], callback, asyncState);
        }

        /// <remarks/>
        public System.Data.DataSet EndGetAuthors(System.IAsyncResult asyncResult) {
            // Waits for the call to finish if it has not yet completed.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Data.DataSet)(results[0]));
        }
    }
}
