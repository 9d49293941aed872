using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using EO.WebBrowser;
using JoinNow.Entities;
using JoinNow.Serialization;

namespace JoinNow
{
    /// <summary>
    /// The JOIN Now main window: it shows the JOIN web client, which reports through registered
    /// JavaScript functions what the user chose; the form then saves the selected files and mails,
    /// or hands back the selected documents.
    /// </summary>
    public partial class frmMain : Form
    {
        /// <summary>JavaScript functions through which the web page reports the user's choice.</summary>
        public const string JSSAVE = "JoinNowSave";
        public const string JSCANCEL = "JoinNowCancel";
        public const string JSSELECT = "JoinNowSelect";

        private static frmMain m_oInstance;

        private IJoinNowWebView m_oJoinNowWebView;
        private JoinNowAppType m_eApplicationType;
        private JoinNowAppMode m_eAppMode;
        private readonly List<JoinNowFileMetaData> m_lstSelectedFiles = new List<JoinNowFileMetaData>();

        /// <summary>The one main form; a new one after the last was closed.</summary>
        public static frmMain Instance
        {
            get
            {
                if (!IsOpen)
                {
                    m_oInstance = new frmMain();
                }
                return m_oInstance;
            }
        }

        internal static bool IsOpen
        {
            get { return m_oInstance != null && !m_oInstance.IsDisposed; }
        }

        public frmMain()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The program that opened the form. Files given without one (the command line) come from
        /// the Windows shell, and the save engine sends their file names as such.
        /// </summary>
        public JoinNowAppType CurrentApplicationType
        {
            get { return m_eApplicationType; }
            set
            {
                m_eApplicationType = value;
                Common.AppType = value == JoinNowAppType.Unknown ? JoinNowAppType.WINDOWS_EXPLORER : value;
            }
        }

        /// <summary>What the form is opened for; the save engine knows the saving modes as Save.</summary>
        public JoinNowAppMode Appmode
        {
            get { return m_eAppMode; }
            set
            {
                m_eAppMode = value;
                Common.AppMode = (value == JoinNowAppMode.OutlookAttachment || value == JoinNowAppMode.CollapsedActionForm) ? JoinNowAppMode.Save : value;
            }
        }

        public List<JoinNowFileMetaData> SelectedFiles
        {
            get { return m_lstSelectedFiles; }
        }

        public MailBoxType CurrentMailBox { get; set; }

        public List<OutlookItem> OutlookItems { get; set; }

        public List<GroupwiseItem> GroupwiseItems { get; set; }

        /// <summary>The document picked in a select mode, valid after OK.</summary>
        public string SelectedOfficeFileKey { get; private set; }

        /// <summary>The stored files picked in a select mode, valid after OK.</summary>
        public List<JoinBlob> SelectedJoinBlobs { get; private set; }

        /// <summary>The outcome of the last save.</summary>
        public JoinNowSaveFileResponse SaveFileResponse { get; private set; }

        private void frmMain_Load(object sender, EventArgs e)
        {
            try
            {
                JoinNowEnvironment oEnvironment = Common.CurrentEnvironment;
                if (oEnvironment != null && oEnvironment.User == null)
                {
                    oEnvironment.User = new User(Environment.UserName, oEnvironment.Language);
                }

                m_oJoinNowWebView = new JoinNowWebView();
                m_oJoinNowWebView.RegisterJSFunction(JSSAVE, new JSExtInvokeHandler(OnSave));
                m_oJoinNowWebView.RegisterJSFunction(JSCANCEL, new JSExtInvokeHandler(OnCancel));
                m_oJoinNowWebView.RegisterJSFunction(JSSELECT, new JSExtInvokeHandler(OnSelect));
                webControl.WebView = m_oJoinNowWebView.WebView;

                string sUrl = Common.DornenoWebFullURL;
                if (!string.IsNullOrEmpty(sUrl))
                {
                    m_oJoinNowWebView.WebView.LoadUrl(sUrl);
                }
            }
            catch (Exception ex)
            {
                Common.LogError(ex, "frmMain.Load");
            }
        }

        /// <summary>
        /// The page reports a save with a JSObject that names the target (ItemKey, DocumentItemKeys),
        /// the template and the description, and the user's choice for mails: SaveAttachments (their
        /// attachments too, inline images left out) and DeleteEmail (delete them once saved). The
        /// selected files and mails are saved there.
        /// </summary>
        private void OnSave(object sender, JSExtInvokeArgs e)
        {
            JSObject oChoice = e.Arguments.Length > 0 ? e.Arguments[0] as JSObject : null;
            if (oChoice != null && (GroupwiseItems != null || OutlookItems != null))
            {
                Common.ActiveEnvironment.User.DeleteEmail = Convert.ToBoolean(oChoice["DeleteEmail"]);
                foreach (List<Attachment> lstAttachments in GroupwiseItems?.Select(i => i.Attachments) ?? OutlookItems.Select(i => i.Attachments))
                {
                    lstAttachments.ForEach(a => a.Selected = !a.IsEmbeddedImage && Convert.ToBoolean(oChoice["SaveAttachments"]));
                }
            }
            FileChecksum oFileChecksum = new FileChecksum();
            oFileChecksum.SelectedFiles = new List<JoinNowFileMetaData>(m_lstSelectedFiles);
            oFileChecksum.SelectedOutlookItems = OutlookItems;
            oFileChecksum.SelectedGroupwiseItems = GroupwiseItems;
            oFileChecksum.SetEventData(oChoice);

            DialogResult = oFileChecksum.CanProcessFilesAsync ? oFileChecksum.StartProcessingFilesAsync() : oFileChecksum.ProcessFiles();
            SaveFileResponse = oFileChecksum.SaveFileResponse;
            Close();
        }

        /// <summary>
        /// The page reports the stored files picked in a select mode, one JSObject each (FileKey,
        /// FileName, ChangedName, Extension; Selected false for one the user unticked). The first
        /// is the document picked for an Office program.
        /// </summary>
        private void OnSelect(object sender, JSExtInvokeArgs e)
        {
            List<JoinBlob> lstBlobs = new List<JoinBlob>();
            foreach (JSObject oBlob in e.Arguments.OfType<JSObject>())
            {
                lstBlobs.Add(new JoinBlob
                {
                    FileKey = oBlob["FileKey"] as string,
                    FileName = oBlob["FileName"] as string ?? string.Empty,
                    ChangedName = oBlob["ChangedName"] as string,
                    Extension = oBlob["Extension"] as string ?? string.Empty,
                    Selected = !false.Equals(oBlob["Selected"]),
                });
            }
            SelectedJoinBlobs = lstBlobs;
            SelectedOfficeFileKey = lstBlobs.Count > 0 ? lstBlobs[0].FileKey : null;
            DialogResult = lstBlobs.Count > 0 ? DialogResult.OK : DialogResult.Cancel;
            Close();
        }

        private void OnCancel(object sender, JSExtInvokeArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void frmMain_FormClosed(object sender, FormClosedEventArgs e)
        {
            // A dialog that closed is not disposed and would not load its page again: the next
            // caller of Instance gets a new form.
            m_oInstance = null;
            if (m_oJoinNowWebView != null)
            {
                m_oJoinNowWebView.Dispose();
                m_oJoinNowWebView = null;
            }
        }
    }
}
