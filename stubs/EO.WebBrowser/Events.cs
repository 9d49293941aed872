// Plain stand-in for the embedded browser library: it renders nothing and runs no engine.
// Event handler types and their arguments. Only navigation events are ever raised (by LoadUrl);
// the answers given through OK/Cancel/ContinueWithoutCertificate go nowhere, as no page waits.
namespace EO.WebBrowser
{
    public delegate void CertificateErrorHandler(object sender, CertificateErrorEventArgs e);
    public delegate void GetClientCertificateHandler(object sender, NeedClientCertificateEventArgs e);
    public delegate void NeedCredentialsHandler(object sender, NeedCredentialsEventArgs e);
    public delegate void BeforeNavigateHandler(object sender, BeforeNavigateEventArgs e);
    public delegate void LoadCompletedEventHandler(object sender, LoadCompletedEventArgs e);
    public delegate void JSDialogEventHandler(object sender, JSDialogEventArgs e);

    public class CertificateErrorEventArgs : System.EventArgs
    {
        internal CertificateErrorEventArgs(string url, string resourceType, int errorCode)
        {
            Url = url; ResourceType = resourceType; ErrorCode = errorCode;
        }

        public string Url { get; }
        public string ResourceType { get; }
        public int ErrorCode { get; }

        /// <summary>Refuses the resource.</summary>
        public void Cancel() { }
    }

    public class NeedClientCertificateEventArgs : System.EventArgs
    {
        internal NeedClientCertificateEventArgs(string host) { Host = host; }

        public string Host { get; }

        public void ContinueWithoutCertificate() { }
    }

    /// <summary>
    /// This stub carries no request details and has no way to answer, unlike the library's, whose
    /// handler can supply a user name and password or cancel.
    /// </summary>
    public class NeedCredentialsEventArgs : System.EventArgs
    {
        internal NeedCredentialsEventArgs() { }
    }

    public class BeforeNavigateEventArgs : System.EventArgs
    {
        internal BeforeNavigateEventArgs(string newUrl) { NewUrl = newUrl; }

        public string NewUrl { get; }
    }

    public class LoadCompletedEventArgs : System.EventArgs
    {
        internal LoadCompletedEventArgs(string url) { Url = url; }

        public string Url { get; }
    }

    public enum JSDialogType
    {
        Alert,
        Confirm
    }

    public class JSDialogEventArgs : System.EventArgs
    {
        internal JSDialogEventArgs(JSDialogType dialogType, string messageText)
        {
            DialogType = dialogType; MessageText = messageText;
        }

        public JSDialogType DialogType { get; }
        public string MessageText { get; }

        public void OK() { }
        public void Cancel() { }
    }
}
