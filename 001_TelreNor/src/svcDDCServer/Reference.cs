// The client of the DDC server's web service (DDCServer/Service.asmx), in the form of a web
// reference named svcDDCServer: the web methods the library calls. Every call after Token carries
// the token in the SOAP header Header.

namespace TelreNor.svcDDCServer {
    using System;
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    
    [System.Web.Services.WebServiceBindingAttribute(Name="ServiceSoap", Namespace=Service.Ns)]
    public partial class Service : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// Each SOAPAction is this namespace plus the method name (Ns + "Download" for Download),
        /// and request and response elements are qualified by it.
        /// </summary>
        internal const string Ns = "http://tempuri.org/";
        
        /// <summary>
        /// Every method marked with SoapHeaderAttribute("HeaderValue") sends this field as its SOAP
        /// header; assign a Header holding the token before calling them.
        /// </summary>
        public Header HeaderValue;
        
        /// <summary>
        /// Token is the only method here without a SoapHeaderAttribute. With wrapped literal style
        /// the C# parameter names become the XML element names, so renaming sUnlockCode changes the
        /// request.
        /// </summary>
        [SoapDocumentMethodAttribute(Ns + "Token", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string Token(string sUnlockCode) {
            // Invoke returns the return value first, followed by any ref or out values in
            // parameter order.
            object[] results = this.Invoke("Token", new object[] {
                        sUnlockCode});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// The parameter is named UnlockCode, not sUnlockCode; as a wire element name it must stay
        /// as it is. Connect in clsFileSystemOnServer treats a true result as a passed check.
        /// </summary>
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "TearDown", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public bool TearDown(string UnlockCode) {
            object[] results = this.Invoke("TearDown", new object[] {
                        UnlockCode});
            return ((bool)(results[0]));
        }
        
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "Download", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string Download(string sServerPath, ref long iSize) {
            // The ref size is sent with the request and read back from results[1], after the
            // returned string in results[0], so the caller's variable holds the server's value
            // afterwards.
            object[] results = this.Invoke("Download", new object[] {
                        sServerPath,
                        iSize});
            iSize = ((long)(results[1]));
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Same shape and ref-size handling as Download, under its own SOAP action.
        /// </summary>
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "DownloadOldVersion", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string DownloadOldVersion(string sServerPath, ref long iSize) {
            object[] results = this.Invoke("DownloadOldVersion", new object[] {
                        sServerPath,
                        iSize});
            iSize = ((long)(results[1]));
            return ((string)(results[0]));
        }
        
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "DownloadHasFinished", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void DownloadHasFinished(string sDownloadUrl) {
            // Returns nothing, but the call still waits for the server's response, and a SOAP
            // fault surfaces as an exception.
            this.Invoke("DownloadHasFinished", new object[] {
                        sDownloadUrl});
        }
        
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "StartUpload", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string StartUpload() {
            // Takes no parameters, so an empty argument array is sent; the string result is
            // returned as is.
            object[] results = this.Invoke("StartUpload", new object[0]);
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// The XmlElement DataType base64Binary makes the serializer send abBlock as base64 text.
        /// UploadBase64 below takes text that is already encoded. iBlockSize travels as a separate
        /// element next to the block.
        /// </summary>
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "Upload", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void Upload(string sFileOnServer, [XmlElementAttribute(DataType="base64Binary")] byte[] abBlock, int iBlockSize) {
            this.Invoke("Upload", new object[] {
                        sFileOnServer,
                        abBlock,
                        iBlockSize});
        }
        
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "UploadBase64", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void UploadBase64(string sFileOnServer, string sBase64Block, int iBlockSize) {
            this.Invoke("UploadBase64", new object[] {
                        sFileOnServer,
                        sBase64Block,
                        iBlockSize});
        }
        
        /// <summary>
        /// The three StopUpload variants differ only in what they send and return: this one adds
        /// the user name to StopUploadEx's arguments.
        /// </summary>
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "StopUploadEx2", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public bool StopUploadEx2(string sServerPath, string sFileOnServer, string sBackupVersion, string sItemKey, string sUserName) {
            object[] results = this.Invoke("StopUploadEx2", new object[] {
                        sServerPath,
                        sFileOnServer,
                        sBackupVersion,
                        sItemKey,
                        sUserName});
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Takes the item key but no user name, and returns a bool.
        /// </summary>
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "StopUploadEx", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public bool StopUploadEx(string sServerPath, string sFileOnServer, string sBackupVersion, string sItemKey) {
            object[] results = this.Invoke("StopUploadEx", new object[] {
                        sServerPath,
                        sFileOnServer,
                        sBackupVersion,
                        sItemKey});
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Sends path, server file and backup version only, and returns nothing.
        /// </summary>
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "StopUpload", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void StopUpload(string sServerPath, string sFileOnServer, string sBackupVersion) {
            this.Invoke("StopUpload", new object[] {
                        sServerPath,
                        sFileOnServer,
                        sBackupVersion});
        }
        
        /// <summary>
        /// LockFile, OpenDoc and CloseDoc all take the user name and blob item key in that order,
        /// and return a string, a bool and nothing respectively.
        /// </summary>
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "LockFile", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string LockFile(string sUserName, string sBlobItemKey) {
            object[] results = this.Invoke("LockFile", new object[] {
                        sUserName,
                        sBlobItemKey});
            return ((string)(results[0]));
        }
        
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "OpenDoc", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public bool OpenDoc(string sUserName, string sBlobItemKey) {
            object[] results = this.Invoke("OpenDoc", new object[] {
                        sUserName,
                        sBlobItemKey});
            return ((bool)(results[0]));
        }
        
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "CloseDoc", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public void CloseDoc(string sUserName, string sBlobItemKey) {
            this.Invoke("CloseDoc", new object[] {
                        sUserName,
                        sBlobItemKey});
        }
        
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "FileExists", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public bool FileExists(string sServerPath) {
            object[] results = this.Invoke("FileExists", new object[] {
                        sServerPath});
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// The result is cast to int, so a size outside the int range cannot be carried by this
        /// method.
        /// </summary>
        [SoapHeaderAttribute("HeaderValue")]
        [SoapDocumentMethodAttribute(Ns + "FileSize", RequestNamespace=Ns, ResponseNamespace=Ns, Use=SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public int FileSize(string sServerPath) {
            object[] results = this.Invoke("FileSize", new object[] {
                        sServerPath});
            return ((int)(results[0]));
        }
    }
    
    /// <summary>The SOAP header that carries the token from Token.</summary>
    [XmlRootAttribute(Namespace=Service.Ns, IsNullable=false)]
    public partial class Header : System.Web.Services.Protocols.SoapHeader {
        
        /// <summary>
        /// Serialized as a child element of Header in namespace Ns.
        /// </summary>
        public string Token;
    }
}
