// The SOAP client of the Dorneno server's DornenoDirect.asmx for the scanner program: the web
// methods it calls.
namespace DornenoScanning.Dorneno.DornenoDirect {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="DornenoDirectSoap", Namespace="http://tempuri.org/")]
    public partial class Server : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// A document-literal, wrapped SOAP call, so request and response each take the web
        /// method's name in the service namespace; Upload.AuthenticateServer calls it after setting
        /// credentials and cookies and turns any exception into false.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TestConnection", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool TestConnection() {
            // Invoke sends no arguments and returns the response's values in order; the single
            // return value is element 0.
            object[] results = this.Invoke("TestConnection", new object[0]);
            // Unboxing assumes a boolean answer; a value of another type throws
            // InvalidCastException here.
            return ((bool)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetBlankPageComplexity", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int GetBlankPageComplexity() {
            object[] results = this.Invoke("GetBlankPageComplexity", new object[0]);
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// A web method of its own, so this limit can differ from GetBlankPageComplexity's;
        /// DornenoScanningApp keeps the two as separate properties.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetBlankPageComplexityColor", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int GetBlankPageComplexityColor() {
            object[] results = this.Invoke("GetBlankPageComplexityColor", new object[0]);
            return ((int)(results[0]));
        }
    }
}
