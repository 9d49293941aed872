/*
 * Shows a modal login form for a server connection, with the user name filled in from the caller.
 * Pressing OK or Enter sends the user name and the encrypted password to the server's Login. A
 * result of 1 stores the name in User and closes the form; any other result shows a message and
 * leaves the form open so the user can try again.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace JoinNow
{
    /// <summary>
    /// The login dialog of DornenoOdmaClass.DoLogin when the caller forces one: user name (the last
    /// login filled in) and password, checked by the server. OK closes only on a login that succeeds.
    /// </summary>
    public class frmLogin : Form
    {
        private readonly TextBox txtUserName = new TextBox { Location = new Point(100, 12), Width = 180 };
        private readonly TextBox txtPassWord = new TextBox { Location = new Point(100, 42), Width = 180, UseSystemPasswordChar = true };
        private readonly ServerConn m_oServer;

        public frmLogin(ServerConn oServer, string sUserName)
        {
            m_oServer = oServer;
            Text = "JOIN Now";
            ClientSize = new Size(300, 110);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            Button btnLogin = new Button { Text = "OK", Location = new Point(124, 76) };
            // A button's DialogResult closes a modal form by itself, so Cancel and Escape need no
            // click handler.
            Button btnCancel = new Button { Text = "Cancel", Location = new Point(205, 76), DialogResult = DialogResult.Cancel };
            btnLogin.Click += btnLogin_Click;
            Controls.AddRange(new Control[] { new Label { Text = "User", Location = new Point(12, 15), AutoSize = true }, txtUserName, new Label { Text = "Password", Location = new Point(12, 45), AutoSize = true }, txtPassWord, btnLogin, btnCancel });
            AcceptButton = btnLogin;
            CancelButton = btnCancel;
            txtUserName.Text = sUserName;
        }

        /// <summary>The user logged in, valid after OK.</summary>
        public string User { get; private set; }

        private void btnLogin_Click(object sender, EventArgs e)
        {
            string sKey = null;
            int iReturn = m_oServer.Login(txtUserName.Text, Common.DornenoEncrypt(txtPassWord.Text, ref sKey));
            if (iReturn == 1)
            {
                User = txtUserName.Text;
                // Setting DialogResult on a modal form closes it and returns OK to the caller of
                // ShowDialog.
                DialogResult = DialogResult.OK;
                return;
            }
            // Turns the result code into a string key. For example, 3 gives "connectionfail", and
            // any code other than 2, 3 or 5 (such as 0 or 4) gives "wrongusernameorpassword".
            string sError = iReturn == 2 ? "nodecosdirectuser" : iReturn == 3 ? "connectionfail" : iReturn == 5 ? "passwordexpired" : "wrongusernameorpassword";
            MessageBox.Show(this, Common.LoadString(sError), Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }
    }
}
