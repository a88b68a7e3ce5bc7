/*
 * Calls the GetAuthors operation of a SOAP web service over HTTP and returns its reply as a
 * DataSet, either by a blocking call or through the BeginGetAuthors/EndGetAuthors pair. An
 * asynchronous call yields its DataSet only once EndGetAuthors is given the IAsyncResult that
 * BeginGetAuthors returned.
 */
namespace PdaClient.PdaData {
    using System.Diagnostics;
    using System.Data;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using System.Web.Services;
    using System;
    using System.Runtime.CompilerServices;
    
    
    [WebServiceBindingAttribute(Name="PdaWSSoap", Namespace="http://www.service.example/PdaWS")]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    public class PdaWS : SoapHttpClientProtocol {
        
        public PdaWS() {
            // Default endpoint; callers can assign Url after construction to reach another server.
            this.Url = "http://localhost/PdaData/PdaWS.asmx";
        }
        
        [SoapDocumentMethodAttribute("http://www.service.example/PdaWS/GetAuthors", RequestNamespace="http://www.service.example/PdaWS", ResponseNamespace="http://www.service.example/PdaWS", Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public DataSet GetAuthors() {
            // The operation takes no parameters, hence the empty argument array; the first
            // returned element carries the DataSet.
            object[] results = this.Invoke("GetAuthors", new object[0]);
            return ((DataSet)(results[0]));
        }
        
        public System.IAsyncResult BeginGetAuthors(System.AsyncCallback callback, object asyncState) {
            // Returns at once; the callback runs when the response arrives.
            return this.BeginInvoke("GetAuthors", new object[0], callback, RuntimeHelpers.GetObjectValue(asyncState));
        }
        
        public DataSet EndGetAuthors(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            // The cast throws InvalidCastException if the first result is not a DataSet.
            return ((DataSet)(results[0]));
        }
    }
}
