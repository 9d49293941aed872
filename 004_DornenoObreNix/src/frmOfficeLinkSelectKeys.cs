using System;
using System.Data;
using System.Windows.Forms;

using JoinNow;

namespace Dorneno.ObreNix
{
    /// <summary>
    /// Asks for the keys a new office document is linked with: its document book, and the address,
    /// contact and folder (with a folder tab), each picked in the related-item selector of the
    /// office link that opened the form.
    /// </summary>
    public partial class frmOfficeLinkSelectKeys : Form
    {
        DornenoOfficeFile m_oOwner;

        public frmOfficeLinkSelectKeys(DornenoOfficeFile oOwner)
        {
            m_oOwner = oOwner;
            InitializeComponent();
        }

        public DornenoOdmaClass Application { get; set; }

        /// <summary>With more than one linked item allowed, each pick adds its keys ("|"-joined).</summary>
        public bool AllowMultipleLinkedItems { get; set; }

        public String DocBookKey
        {
            get { return Convert.ToString(cmbBooks.SelectedValue); }
        }

        public String AddressKey
        {
            get { return txtAddress.Text; }
        }

        public String ContactKey
        {
            get { return txtContact.Text; }
        }

        public String FolderKey
        {
            get { return txtFolder.Text; }
        }

        public String FolderTabKey
        {
            get { return txtFolderTab.Text; }
        }

        private void frmOfficeLinkSelectKeys_Load(object sender, EventArgs e)
        {
            DataSet ds = Application.ServerObject.GetBooks("DOCUMENT", "DOCUMENT", "A");
            if ((ds != null) && (ds.Tables.Count > 0))
            {
                cmbBooks.DisplayMember = "TEXT1";
                cmbBooks.ValueMember = "ITEM_KEY";
                cmbBooks.DataSource = ds.Tables[0];
            }
        }

        private void PickInto(TextBox txtKeys, String sItemType)
        {
            String sKeys = m_oOwner.SelectRelatedItem(sItemType);
            if (sKeys.Length == 0)
            {
                return;
            }
            txtKeys.Text = (AllowMultipleLinkedItems && (txtKeys.Text.Length > 0)) ? txtKeys.Text + "|" + sKeys : sKeys;
        }

        private void btnAddress_Click(object sender, EventArgs e)
        {
            PickInto(txtAddress, "ADDRESS");
        }

        private void btnContact_Click(object sender, EventArgs e)
        {
            PickInto(txtContact, "CONTACT");
        }

        private void btnFolder_Click(object sender, EventArgs e)
        {
            PickInto(txtFolder, "FOLDER");
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (DocBookKey.Length > 0)
            {
                DialogResult = DialogResult.OK;
            }
        }
    }
}
