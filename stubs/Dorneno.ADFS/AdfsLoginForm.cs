// Plain stand-in for the ADFS (federated) sign-in form. No ADFS sign-in service runs on this machine,
// so the form only says so and ends without a login: Result stays Cancelled and UserData empty.
using System.Windows.Forms;

namespace Dorneno.ADFS
{
    public enum LoginResult
    {
        Cancelled,
        LoginOk,
        Success = LoginOk
    }

    public class UserData
    {
        public string JoinUserName { get; set; }
    }
}

namespace Dorneno.ADFS.Forms
{
    public class AdfsLoginForm : Form
    {
        public AdfsLoginForm(string sRelativeResultUrl)
        {
            Text = "ADFS";
            Controls.Add(new Label { Dock = DockStyle.Fill, Text = "No ADFS sign-in service is available." });
        }

        public string JoinServerUrl { get; set; }

        public string PrefillUserName { get; set; }

        public LoginResult Result { get; private set; } = LoginResult.Cancelled;

        public UserData UserData { get; } = new UserData();
    }
}
