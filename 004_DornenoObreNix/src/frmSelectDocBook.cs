using System;
using System.Data;
using System.Windows.Forms;

using JoinNow;

namespace Dorneno.ObreNix
{
    /// <summary>
    /// Lets the user pick a document book from the tree of books under "DOCUMENT"; sub-books are
    /// read when a book is opened. Read-only books cannot be picked.
    /// </summary>
    public partial class frmSelectDocBook : Form
    {
        public frmSelectDocBook()
        {
            InitializeComponent();
        }

        public DornenoOdmaClass Application { get; set; }

        /// <summary>The book picked; empty until OK.</summary>
        public String BookKey { get; private set; } = String.Empty;

        private void frmSelectDocBook_Load(object sender, EventArgs e)
        {
            AddBooks(tvBooks.Nodes, "DOCUMENT");
        }

        /// <summary>Adds the books under the parent; a book that has children gets a placeholder until it is opened.</summary>
        private void AddBooks(TreeNodeCollection colNodes, String sParentKey)
        {
            DataSet ds = Application.ServerObject.GetBooks(sParentKey, "DOCUMENT", "A");
            if ((ds == null) || (ds.Tables.Count == 0))
            {
                return;
            }
            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                int iBookProperty = Convert.ToInt32(dr["BOOKPROPERTY"]);
                TreeNode oNode = colNodes.Add(DornenoOfficeFile.GetStringFromRow(dr, "TEXT1"));
                oNode.Tag = DornenoOfficeFile.GetStringFromRow(dr, "ITEM_KEY");
                oNode.Name = (iBookProperty < 2) ? "READONLY" : String.Empty;
                if ((iBookProperty % 2) == 1)
                {
                    oNode.Nodes.Add(String.Empty);
                }
            }
        }

        private void tvBooks_BeforeExpand(object sender, TreeViewCancelEventArgs e)
        {
            if ((e.Node.Nodes.Count == 1) && (e.Node.Nodes[0].Tag == null))
            {
                e.Node.Nodes.Clear();
                AddBooks(e.Node.Nodes, (String)e.Node.Tag);
            }
        }

        private void tvBooks_AfterSelect(object sender, TreeViewEventArgs e)
        {
            btnOK.Enabled = (e.Node.Tag != null) && (e.Node.Name != "READONLY");
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            BookKey = (String)tvBooks.SelectedNode.Tag;
            DialogResult = DialogResult.OK;
        }
    }
}
