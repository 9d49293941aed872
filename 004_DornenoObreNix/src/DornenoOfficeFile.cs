/*
 * Connects an office add-in to a document-management back end. It logs in on first use, then lets
 * callers pick books and related addresses, contacts and folders through dialogs, insert or upload
 * files as items, update item metadata, and read mail-merge, search and lookup-table data. Nearly
 * every public member first calls ReadyForUse, which creates the DornenoOdmaClass object, runs the
 * login and builds its ServerObject, and then InvalidLicense, which asks that server object
 * whether linking is disabled. Rows picked in SelectRelatedItem are kept in m_sr and handed to
 * later inserts, updates and mail-merge lookups, so one call's selection shapes the next. Failures
 * are mostly written to Trace and returned as empty strings, false, null or -1 rather than thrown.
 */
using System;
using System.Collections;
using System.Text;
using System.Diagnostics;
using System.Windows.Forms;
using System.Data;
using System.Xml;
using System.IO;
using Microsoft.Win32;

using JoinNow;

using FenbeTra;

using Dorneno.ADFS.Forms;

namespace Dorneno.ObreNix
{
    /// <summary>
    /// Each instance keeps its own login flag, application object and selection. The license result
    /// and the item-profile cache are static, so every instance in the process shares them.
    /// </summary>
    public class DornenoOfficeFile
    {
        /// <summary>
        /// Set only after a login that yields a user name. Once true, ReadyForUse returns at once
        /// without touching the server. The ActiveEnvironment setter clears it so the next call
        /// logs in again.
        /// </summary>
        bool m_bLoggedIn;
        /// <summary>
        /// Created lazily by ReadyForUse and reused afterwards. Its ServerObject is replaced on
        /// each successful login, and nearly every method here goes through that ServerObject.
        /// </summary>
        DornenoOdmaClass m_OdmaApplication;
        /// <summary>
        /// Backs AllowMultipleLinkedItems. It defaults to false, so the selection dialogs allow a
        /// single linked item until a caller turns it on.
        /// </summary>
        bool m_bAllowMultipleLinkedItems;

        /// <summary>
        /// Three states: -1 not yet known, 0 licensed, 1 linking disabled. The field is static, so
        /// once a successful login lets InvalidLicense settle it to 0 or 1, that answer holds for
        /// every instance for the rest of the process.
        /// </summary>
        static int m_iInvalidLicense = -1;
        /// <summary>
        /// Item profile last fetched by GetTableValuesInternal, together with the book key it
        /// belongs to. A request for the same book, compared without regard to case, reuses this
        /// DataSet instead of calling GetItemProfile again.
        /// </summary>
        static DataSet m_dsCacheItemProfile = null;
        static String m_sCacheBookKey = String.Empty;

        /// <summary>
        /// Rows picked in SelectRelatedItem, grouped by item type. It stays null until the first
        /// non-empty selection. It is passed to every OfficeLinkDornenoItem this class builds and
        /// is read back by GetMailMergeInfo.
        /// </summary>
        OfficeLinkSelectedRows m_sr;

        public DornenoOfficeFile()
        {
        }

        /// <summary>
        /// Resolves the flag lazily. While it is -1, the getter calls ReadyForUse, and only a
        /// successful login lets it read LinkLibraryDisabled. If login fails, the flag stays -1,
        /// the property reports false, and the next read tries again.
        /// </summary>
        public bool InvalidLicense
        {
            get
            {
                try
                {
                    if (m_iInvalidLicense == -1)
                    {
                        if (ReadyForUse())
                        {
                            if (m_OdmaApplication.ServerObject.LinkLibraryDisabled)
                            {
                                m_iInvalidLicense = 1;
                            }
                            else
                            {
                                m_iInvalidLicense = 0;
                            }
                        }

                        // The warning box appears only in the read that first settles the flag to
                        // 1. Later reads skip the whole block because the flag is no longer -1.
                        if (m_iInvalidLicense == 1)
                        {                        
                            String sError = String.Empty;
                            sError = Common.LoadString("LicensekeyDisableWarning");
                            Trace.WriteLine("Error occurred:" + sError);
                            MessageBox.Show(sError, "Dorneno Document", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(ex);
                }

                // Any value other than 1 counts as licensed here, including the unresolved -1.
                return m_iInvalidLicense == 1;
            }
        }

        /// <summary>
        /// Exposes the accumulated selection so code inside the assembly can see what
        /// SelectRelatedItem collected.
        /// </summary>
        internal OfficeLinkSelectedRows Selection
        {
            get
            {
                return m_sr;
            }
        }

        /// <summary>
        /// Shows the key-selection dialog and, on OK, fills all five ref parameters and returns
        /// true. On any other dialog result, or when login fails, the ref values keep what the
        /// caller passed and false is returned. ItemKey comes from DornenoOdmaGetUid, so a new item
        /// key is reserved only after the user confirms.
        /// </summary>
        public bool GetDornenoData(ref String ItemKey, ref String BookKey, ref String AddressKey,
            ref String ContactKey, ref String FolderKey)
        {
            bool bReturnval = false;

            if (!InvalidLicense)
            {
                // The wait cursor covers the possibly slow login in ReadyForUse. It is reset to
                // default before the modal dialog opens.
                Cursor.Current = Cursors.WaitCursor;
                if (ReadyForUse())
                {
                    Trace.WriteLine("GetDornenoData called");

                    frmOfficeLinkSelectKeys F = new frmOfficeLinkSelectKeys(this);
                    F.Application = m_OdmaApplication;
                    F.AllowMultipleLinkedItems = AllowMultipleLinkedItems;
                    Cursor.Current = Cursors.Default;
                    DialogResult iResult = F.ShowDialog();
                    if (iResult == DialogResult.OK)
                    {
                        Trace.WriteLine("GetDornenoData returned OK");
                        ItemKey = this.DornenoOdmaGetUid();

                        BookKey = F.DocBookKey;
                        BookKey = BookKey.TrimEnd();

                        AddressKey = F.AddressKey;
                        AddressKey = AddressKey.TrimEnd();

                        ContactKey = F.ContactKey;
                        ContactKey = ContactKey.TrimEnd();
                                        
                        FolderKey = F.FolderKey;
                        FolderKey = FolderKey.TrimEnd();

                        // A non-empty folder tab is appended to the folder key after a pipe. For
                        // example, folder F7 with tab T2 gives FolderKey F7|T2. With no tab,
                        // FolderKey stays F7.
                        String sFolderTabKey = F.FolderTabKey;
                        sFolderTabKey = sFolderTabKey.TrimEnd();
                        if (sFolderTabKey.Length > 0)
                        {
                            FolderKey = FolderKey + "|" + sFolderTabKey;
                        }

                        bReturnval = true;
                    }
                    else
                    {
                        Trace.WriteLine("GetDornenoData returned " + iResult);
                    }
                    F = null;
                }
                // The cursor is reset here as well, which covers the path where login failed and
                // the dialog never opened.
                Cursor.Current = Cursors.Default;
                Trace.WriteLine("GetDornenoData returned OK");
                Trace.Flush();
            }
            return bReturnval;
        }

        /// <summary>
        /// Lists the top-level document books by using DOCUMENT as the parent key.
        /// </summary>
        public String GetDocumentBooks()
        {
            return GetDocumentBooks("DOCUMENT");
        }

        /// <summary>
        /// Builds a BOOKS XML string by hand, with one BOOK element per row not marked deleted.
        /// When the server returns no table or no rows, the result is an empty string rather than
        /// an empty BOOKS element. An exception, such as Convert.ToInt32 failing on a null
        /// BOOKPROPERTY, also yields an empty string.
        /// </summary>
        public String GetDocumentBooks(String sParentKey)
        {
            String sReturnVal = String.Empty;
            String sBooks = String.Empty;
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    DataSet ds = m_OdmaApplication.ServerObject.GetBooks(sParentKey, "DOCUMENT", "A");
                    if ((ds.Tables.Count > 0) && (ds.Tables[0].Rows.Count > 0))
                    {
                        for (int x = 0; x < ds.Tables[0].Rows.Count; x++)
                        {
                            DataRow dr = ds.Tables[0].Rows[x];
                            if (dr.RowState != DataRowState.Deleted)
                            {
                                String sItemKey = DornenoOfficeFile.GetStringFromRow(dr, "ITEM_KEY");
                                // Only the display name goes through XMLEncode before it is placed
                                // in element text.
                                String sDisplayName = mdlGlobal.XMLEncode(DornenoOfficeFile.GetStringFromRow(dr, "TEXT1"));
                                // BOOKPROPERTY is read as two flags: an odd value means the book
                                // can hold children, and a value below 2 means read-only. For
                                // example, 3 gives HASCHILDREN 1 and READONLY 0, 1 gives
                                // HASCHILDREN 1 and READONLY 1, and 2 gives HASCHILDREN 0 and
                                // READONLY 0.
                                bool bCanContainChildren = (Convert.ToInt32(dr["BOOKPROPERTY"]) % 2) == 1;
                                bool bReadOnly = Convert.ToInt32(dr["BOOKPROPERTY"]) < 2;

                                sBooks = sBooks + "  <BOOK>\r\n";
                                sBooks = sBooks + "    <ITEMKEY>" + sItemKey + "</ITEMKEY>\r\n";
                                sBooks = sBooks + "    <DISPLAYNAME>" + sDisplayName + "</DISPLAYNAME>\r\n";

                                if (bCanContainChildren)
                                {
                                    sBooks = sBooks + "    <HASCHILDREN>1</HASCHILDREN>\r\n";
                                }
                                else
                                {
                                    sBooks = sBooks + "    <HASCHILDREN>0</HASCHILDREN>\r\n";
                                }

                                if (bReadOnly)
                                {
                                    sBooks = sBooks + "    <READONLY>1</READONLY>\r\n";
                                }
                                else
                                {
                                    sBooks = sBooks + "    <READONLY>0</READONLY>\r\n";
                                }

                                sBooks = sBooks + "  </BOOK>\r\n";
                            }
                        }
                        // The wrapper is added only after the loop. So if every row was marked
                        // deleted, the result is a BOOKS element with nothing inside.
                        sReturnVal = "<BOOKS>\r\n";
                        sReturnVal = sReturnVal + sBooks;
                        sReturnVal = sReturnVal + "</BOOKS>";
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return sReturnVal;
        }

        /// <summary>
        /// Returns the server's own document-book string unchanged. It is empty when not ready, not
        /// licensed, or on error.
        /// </summary>
        public String GetAllDocumentBooks()
        {
            String sReturnVal = String.Empty;
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    sReturnVal = m_OdmaApplication.ServerObject.GetDocumentBooks("A");
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return sReturnVal;
        }

        /// <summary>
        /// Returns the key of the book picked in the dialog. It is an empty string when the dialog
        /// closes with anything other than OK.
        /// </summary>
        public String ShowDocumentBookWindow()
        {
            String sReturnVal = String.Empty;
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    frmSelectDocBook dlg = new frmSelectDocBook();
                    dlg.Application = m_OdmaApplication;
                    DialogResult iResult = dlg.ShowDialog();
                    if (iResult == DialogResult.OK)
                    {
                        sReturnVal = dlg.BookKey;                
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return sReturnVal;
        }

        /// <summary>
        /// Lets the user pick related items of the given type and returns their keys, pipe-joined
        /// when several are allowed. The picked rows are also added to m_sr under sItemType. Later
        /// inserts, updates and GetMailMergeInfo can then use them without another server query.
        /// </summary>
        public String SelectRelatedItem(String sItemType)
        {
            String sItemKey = String.Empty;
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    frmSelectRelItem frm = new frmSelectRelItem();
                    frm.Server = new clsServerConn(m_OdmaApplication.ServerObject);
                    // The dialog limits itself to one pick unless AllowMultipleLinkedItems is on.
                    frm.MaxOneSelection = !AllowMultipleLinkedItems;
                    frm.ActiveInOfficeLink = true;
                    frm.User = FenbeTra.mdlGlobal.CurrentEnvironment.User;
                    frm.Cursor = Cursors.Default;
                    // Chooses the dialog's search field. ADDRESS maps to COMPANY and FOLDER maps
                    // to TEXT2, both matched after trimming. Any other non-empty type is passed
                    // through as the field name, and an empty type leaves the dialog's own
                    // default.
                    if (sItemType.Trim() == "ADDRESS")
                    {
                        frm.Field = "COMPANY";
                    }
                    else if (sItemType.Trim() == "FOLDER")
                    {
                        frm.Field = "TEXT2";
                    }
                    else if (!String.IsNullOrEmpty(sItemType))
                    {
                        frm.Field = sItemType;
                    }

                    // The dialog's result is not checked. Whatever Selection holds after it closes
                    // is used.
                    frm.ShowDialog();
                    if (frm.Selection.Count > 0)
                    {
                        if (m_sr == null)
                        {
                            m_sr = new OfficeLinkSelectedRows();
                        }
                        // All selected rows are stored even when only the first key is returned.
                        // So m_sr can hold more rows than the caller receives keys for.
                        m_sr.AddRows(sItemType, frm.SelectedItems);

                        // Keys are trimmed on the right. With picks "A1 " and "A2" and multiple
                        // items allowed, the result is A1|A2; otherwise it is just A1.
                        sItemKey = frm.Selection[0].ToString().TrimEnd();

                        if (this.AllowMultipleLinkedItems)
                        {
                            for (int x = 1; x < frm.Selection.Count; x++)
                            {
                                sItemKey = sItemKey + "|" + frm.Selection[x].ToString().TrimEnd();
                            }
                        }                    
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return sItemKey;
        }

        /// <summary>
        /// Passes the address key straight to the server and returns its contact string. It is
        /// empty when not ready, not licensed, or on error.
        /// </summary>
        public String GetContacts(String sAddressKey)
        {
            String sReturnVal = String.Empty;
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    sReturnVal = m_OdmaApplication.ServerObject.GetContacts(sAddressKey);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return sReturnVal;
        }

        /// <summary>
        /// Updates an existing item's metadata without setting any address, contact or folder link.
        /// </summary>
        public void UpdateFile(String sBlobKey, String sXMLMetaData)
        {
            this.UpdateFileAndLink(sBlobKey, sXMLMetaData, String.Empty, String.Empty, String.Empty);
        }

        /// <summary>
        /// Builds an item object for the blob and calls UpdateItem on it. Nothing happens if the
        /// builder returns null, for example when the blob has no parent document. Errors are only
        /// traced, so the caller gets no sign of failure.
        /// </summary>
        public void UpdateFileAndLink(String sBlobKey, String sXMLMetaData,
            String sAddressKey, String sContactKey, String sFolderKey)
        {
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    OfficeLinkDornenoItem oDornenoItem = null;

                    oDornenoItem = CreateOfficeLinkDornenoItemObject(sBlobKey, sXMLMetaData, sAddressKey, sContactKey, sFolderKey);

                    if (oDornenoItem != null)
                    {
                        oDornenoItem.UpdateItem();
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
        }

        /// <summary>
        /// Works like UpdateFile, but calls UpdateBlobItem instead of UpdateItem on the built
        /// object.
        /// </summary>
        public void UpdateFileDetails(String sBlobKey, String sXMLMetaData)
        {
            // ReadyForUse is checked inside CreateOfficeLinkDornenoItemObject rather than here.
            if (!InvalidLicense)
            {
                try
                {
                    OfficeLinkDornenoItem oDornenoItem = null;

                    oDornenoItem = CreateOfficeLinkDornenoItemObject(sBlobKey, sXMLMetaData);

                    if (oDornenoItem != null)
                    {
                        oDornenoItem.UpdateBlobItem();
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(ex);
                }
            }
        }

        /// <summary>
        /// Overload for callers that link nothing; it passes empty address, contact and folder
        /// keys.
        /// </summary>
        private OfficeLinkDornenoItem CreateOfficeLinkDornenoItemObject(String sBlobKey, String sXMLMetaData)
        {
            return CreateOfficeLinkDornenoItemObject(sBlobKey, sXMLMetaData, String.Empty, String.Empty, String.Empty);
        }

        /// <summary>
        /// Wraps a blob key and its metadata XML into an OfficeLinkDornenoItem tied to the blob's
        /// parent document. Returns null in these cases: not ready or not licensed, either string
        /// empty, no parent document found by the server, or any exception, including LoadXml
        /// rejecting malformed XML.
        /// </summary>
        private OfficeLinkDornenoItem CreateOfficeLinkDornenoItemObject(String sBlobKey, String sXMLMetaData,
            String sAddressKey, String sContactKey, String sFolderKey)
        {
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    if ((sBlobKey.Length > 0) && (sXMLMetaData.Length > 0))
                    {
                        String sDocumentKey = m_OdmaApplication.ServerObject.GetParentDocument(sBlobKey);

                        if (sDocumentKey.Length > 0)
                        {
                            XmlDocument xmlDoc = new XmlDocument();
                            if (!String.IsNullOrEmpty(sXMLMetaData))
                            {
                                Trace.WriteLine("Loading XML");
                                xmlDoc.LoadXml(sXMLMetaData);
                                Trace.WriteLine("Loaded XML");
                            }
                            // The book key is passed as empty, because the item is located through
                            // its parent document key.
                            OfficeLinkDornenoItem oDornenoItem = new OfficeLinkDornenoItem(sBlobKey, sDocumentKey, String.Empty,
                                sAddressKey, sContactKey, sFolderKey, xmlDoc);
                            oDornenoItem.Application = m_OdmaApplication;
                            // Hands over the current selection so the item can use rows picked
                            // earlier in SelectRelatedItem.
                            oDornenoItem.SelectedRows = m_sr;
                            return oDornenoItem;                        
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return null;
        }

        /// <summary>
        /// Returns the server's mark for the blob. It is an empty string when not ready, not
        /// licensed, or on error.
        /// </summary>
        public String GetMark(String sBlobKey)
        {
            String sMark = String.Empty;
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    sMark = m_OdmaApplication.ServerObject.GetMark(sBlobKey);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return sMark;
        }

        /// <summary>
        /// Returns the server's barcode for the blob. It is an empty string when not ready, not
        /// licensed, or on error.
        /// </summary>
        public String GetBarcode(String sBlobKey)
        {
            String sBarCode = String.Empty;
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    sBarCode = m_OdmaApplication.ServerObject.GetBarcode(sBlobKey);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return sBarCode;
        }

        /// <summary>
        /// Reserves a new document through the ODMA object's NewDoc. It returns the key with every
        /// occurrence of the current environment's ODMA prefix removed, since String.Replace
        /// replaces all matches. InsertFile puts the prefix back before building a DocumentId or a
        /// file transfer. Returns an empty string when not ready or not licensed.
        /// </summary>
        public String DornenoOdmaGetUid()
        {        
            if (ReadyForUse() && !InvalidLicense)
            {
                if (m_OdmaApplication != null)
                {
                    int hNode = 0;
                    // hNode is passed by ref because NewDoc takes it that way; only the returned
                    // key is used afterwards.
                    String sItemKey = m_OdmaApplication.NewDoc(ref hNode, 0, String.Empty, String.Empty);
                    return sItemKey.Replace(Common.CurrentEnvironment.ODMAPrefix, "");
                }
            }

            return String.Empty;
        }

        /// <summary>
        /// Ensures a logged-in session exists and reports whether one does. The first call creates
        /// the ODMA object and hooks the ADFS login handler, then logs in unless the shared
        /// environment already has a user. Only a user with a non-empty name counts as success.
        /// Success builds the FenbeTra user and a new ServerConn, sets the thread's UI culture, and
        /// sets m_bLoggedIn, which short-circuits every later call.
        /// </summary>
        internal bool ReadyForUse()
        {
            try
            {
                if (m_bLoggedIn)
                {
                    return true;
                }

                // Tracing is set up before the first trace line of the login, so a configured
                // trace file captures the login steps.
                InitiateTracing();

                Trace.WriteLine("Creating ODMA application object");
                if (m_OdmaApplication == null)
                {
                    m_OdmaApplication = new DornenoOdmaClass();
                    // The handler is attached only when the object is created, so repeated calls
                    // do not subscribe it twice.
                    m_OdmaApplication.OnAdfsLogin += this.OnAdfsLogin;
                }

                Trace.WriteLine("Start Login Procedure");

                // A user may already be set in the shared environment by an earlier login. In that
                // case DoLogin is not called again.
                if (Common.CurrentEnvironment.User != null)
                {
                    Trace.WriteLine("Already logged in!");
                }
                else
                {
                    m_OdmaApplication.DoLogin(0, false, false);
                }

                if (Common.CurrentEnvironment.User != null && !String.IsNullOrEmpty(Common.CurrentEnvironment.User.UserName))
                {
                    // SelectRelatedItem hands this FenbeTra user to its dialog, so it must be in
                    // place before any selection.
                    FenbeTra.mdlGlobal.CurrentEnvironment.User = new clsUser(Common.CurrentEnvironment.User, FenbeTra.mdlGlobal.CurrentEnvironment);

                    Trace.WriteLine("Login Succeeded");
                    // A fresh server connection is built for the logged-in user on every
                    // successful login. Everything reached through ServerObject then runs against
                    // it.
                    m_OdmaApplication.ServerObject = new ServerConn(false, Common.CurrentEnvironment.User.UserName, Common.CurrentEnvironment.User.GetLanguageAsString(), true, (JoinNowEnvironment)null, "OBRENIX");
                    Trace.WriteLine("Server Object Created");

                    // The user's language string is upper-cased and used as a culture name. If no
                    // culture matches that name, CultureInfo throws, the catch below runs, and the
                    // login flag stays false.
                    System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(Common.CurrentEnvironment.User.GetLanguageAsString().ToUpper());

                    m_bLoggedIn = true;
                    return true;
                }
                else
                {
                    Trace.WriteLine("Login Failed");
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Error Occured: " + ex.Message);
                // Any exception during login is shown to the user in a message box as well as
                // traced. The method then falls through to return false.
                MessageBox.Show("The file can't be saved in Dorneno: " + ex.Message, "Dorneno Document", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }

            Trace.WriteLine("OfficeLink object will not be used now!");
            return false;
        }

        /// <summary>
        /// Answers the ODMA object's ADFS login request. It shows the ADFS login form against the
        /// given server URL with the user name prefilled, and returns the join user name on
        /// success. Any other result, or an exception, returns null.
        /// </summary>
        private String OnAdfsLogin(IWin32Window owner, String sServerUrl, String sPrefillUser)
        {
            try
            {
                AdfsLoginForm oLoginForm = new AdfsLoginForm("/AdfsLoginResult.ashx");
                oLoginForm.JoinServerUrl = sServerUrl;
                oLoginForm.PrefillUserName = sPrefillUser;
                oLoginForm.ShowDialog(owner);

                Dorneno.ADFS.LoginResult oResult = oLoginForm.Result;

                if (oResult == Dorneno.ADFS.LoginResult.Success)
                {
                    return oLoginForm.UserData.JoinUserName;
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }

            return null;
        }

        /// <summary>
        /// Adds a text-file trace listener when the environment configuration names an
        /// OfficeLinkTraceFile. An empty setting leaves tracing unchanged, and a failure while
        /// creating the listener is ignored.
        /// </summary>
        internal void InitiateTracing()
        {
            String sTraceFile = Common.ActiveEnvironment.DornenoConfig("OfficeLinkTraceFile", String.Empty).ToString();
            if (sTraceFile.Length > 0)
            {
                try
                {
                    TextWriterTraceListener oTextWrite = new TextWriterTraceListener(sTraceFile, "OfficeLinkTrace");
                    Trace.Listeners.Add(oTextWrite);
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Forwards with PrepareForOpeningWithOdma set to true. It returns 0 without doing anything
        /// when linking is disabled.
        /// </summary>
        public int InsertFile(String FilePath, ref String ItemKey, String BookKey, 
            String AddressKey, String ContactKey, String FolderKey, String XmlMetaData)
        {
            if (InvalidLicense)
            {
                return 0;
            }
            else
            {
                return this.InsertFile(FilePath, ref ItemKey, BookKey, AddressKey, ContactKey, FolderKey, XmlMetaData, true);
            }
        }

        /// <summary>
        /// Stores a local file as an item and returns its sequence number. When the item or book
        /// key is missing, the SaveAs dialog supplies them; the item is then inserted with its
        /// links and the file uploaded as a new version. Returns 0 when linking is disabled or the
        /// user saved locally. Returns -1 when not ready, the file is missing, the user cancels or
        /// declines the addressee prompt, insertion fails, or the number can't be parsed; otherwise
        /// the parsed number.
        /// </summary>
        public int InsertFile(String FilePath, ref String ItemKey, String BookKey, 
            String AddressKey, String ContactKey, String FolderKey, String XmlMetaData, bool PrepareForOpeningWithOdma)
        {
            if (InvalidLicense)
            {
                return 0;
            }
            else
            {
                if (ReadyForUse())
                {
                    Trace.WriteLine("Insert File called");
                    String sOdmaItemKey = String.Empty;
                    bool bOdmaCancel = false;

                    int iReturnVal = -1;

                    if (ReadyForUse())
                    {
                        Trace.WriteLine("Insert File called");
                        if (File.Exists(FilePath))
                        {
                            Trace.WriteLine("File exists");
                            String sDocumentKey = String.Empty;

                            // If either key is missing, the user goes through the SaveAs dialog. A
                            // freshly reserved item key is adopted only when the dialog ends with
                            // result 0, which the trace labels OK.
                            if ((ItemKey == null) || (ItemKey.Length == 0)
                                || (BookKey == null) || (BookKey.Length == 0))
                            {
                                Trace.WriteLine("ItemKey or BookKey empty, show SaveAs dialog");
                                String TempItemKey;

                                TempItemKey = this.DornenoOdmaGetUid();

                                FenbeTra.frmSaveFile F = new FenbeTra.frmSaveFile();

                                F.InitMerge(0);
                                F.Server = new clsServerConn(m_OdmaApplication.ServerObject);
                                F.ClientHwnd = 0;
                                F.Extension = Path.GetExtension(FilePath);
                                // The dialog receives the reserved key with the ODMA prefix put
                                // back in front.
                                F.DocumentId = Common.CurrentEnvironment.ODMAPrefix + TempItemKey;
                                F.ActiveInOfficeLink = true;
                                F.LoginDone(Common.CurrentEnvironment.User.UserName);
                                F.ShowDialog();

                                if (F.Result == 0)
                                {
                                    Trace.WriteLine("SaveAs Dialog returned 'OK'");

                                    ItemKey = TempItemKey;
                                    // On OK, the dialog also supplies the book key and a document
                                    // key that the trace labels as existing. Otherwise
                                    // sDocumentKey stays empty.
                                    BookKey = F.DocumentBookKey;
                                    sDocumentKey = F.DocumentKey;

                                    Trace.WriteLine("BlobKey=" + ItemKey + "; BookKey=" + BookKey + "; DocumentKey(existing)=" + sDocumentKey);
                                }
                                else
                                {
                                    // Result 6, traced as Local Machine, skips the server
                                    // entirely. The file is copied to a path chosen in a standard
                                    // save dialog, and ItemKey becomes that path, which is empty
                                    // if the dialog was cancelled. The method then returns 0.
                                    if (F.Result == 6)
                                    {
                                        Trace.WriteLine("SaveAs Dialog returned 'Local Machine'");
                                        SaveFileDialog oFileDialog = new SaveFileDialog();
                                        oFileDialog.Title = F.Text;
                                        oFileDialog.OverwritePrompt = true;
                                        oFileDialog.Filter = "Word Document (*.DOC)|*.DOC";
                                        oFileDialog.ShowDialog();
                                        if (oFileDialog.FileName.Length > 0)
                                        {
                                            Trace.WriteLine("Copying " + FilePath + " to " + oFileDialog.FileName);
                                            System.IO.File.Copy(FilePath, oFileDialog.FileName, true);
                                        }
                                        ItemKey = oFileDialog.FileName;
                                        return 0;
                                    }
                                    else if (F.Result == 2)
                                    {
                                        Trace.WriteLine("SaveAs Dialog returned 'Cancel'");
                                        bOdmaCancel = true;
                                    }
                                }

                            }
                            else
                            {
                                Trace.WriteLine("All info present in params: BlobKey=" + ItemKey + "; BookKey=" + BookKey);                            
                            }

                            if (!bOdmaCancel)
                            {
                                Cursor.Current = Cursors.WaitCursor;
                                Cursor.Show();
                                // Decides whether to check the addressee. A key containing BRS in
                                // any case qualifies, but a single key without a pipe must also
                                // start with it. So brs12 and A1|BRS2 are checked, while A1BRS is
                                // not.
                                bool bCheckLocationTag = AddressKey.ToUpper().IndexOf("BRS") >= 0;

                                if (bCheckLocationTag && (AddressKey.IndexOf("|") < 0))
                                {
                                    bCheckLocationTag = AddressKey.ToUpper().StartsWith("BRS");
                                }

                                // The whole AddressKey, pipes included, is passed to
                                // AddresseeIsAlive. Answering anything but Yes returns -1 before
                                // anything is inserted, leaving ItemKey as it is. The prompt text
                                // depends on whether multiple linked items are allowed.
                                if (bCheckLocationTag && !m_OdmaApplication.ServerObject.AddresseeIsAlive(AddressKey))
                                {
                                    String sMessage = String.Empty;
                                    if (AllowMultipleLinkedItems)
                                    {
                                        sMessage = Common.LoadString("VerifyBrsAddressee");
                                    }
                                    else
                                    {
                                        sMessage = Common.LoadString("addresseenotalive");
                                    }

                                    if (MessageBox.Show(sMessage, "Office Link", MessageBoxButtons.YesNo) != DialogResult.Yes)
                                    {
                                        return iReturnVal;
                                    }
                                }

                                Trace.WriteLine("Inserting Item...");
                                // The prefixed key is the form used by the file transfers and the
                                // document-name lookup below.
                                sOdmaItemKey = Common.CurrentEnvironment.ODMAPrefix + ItemKey;
                                // Empty metadata gives an empty XmlDocument rather than skipping
                                // the item. Malformed metadata makes LoadXml throw, and nothing in
                                // this method catches it, so the exception reaches the caller.
                                XmlDocument xmlDoc = new XmlDocument();
                                if (!String.IsNullOrEmpty(XmlMetaData))
                                {
                                    Trace.WriteLine("Loading XML");
                                    xmlDoc.LoadXml(XmlMetaData);
                                    Trace.WriteLine("Loaded XML");
                                }

                                OfficeLinkDornenoItem oDornenoItem = new OfficeLinkDornenoItem(ItemKey,
                                        sDocumentKey, BookKey, AddressKey,
                                        ContactKey, FolderKey, xmlDoc);
                                oDornenoItem.Application = m_OdmaApplication;
                                oDornenoItem.Extension = Path.GetExtension(FilePath);
                                oDornenoItem.SelectedRows = m_sr;
                                if (oDornenoItem.InsertItem())
                                {
                                    Trace.WriteLine("Item Inserted!");
                                    // With ODMA preparation, the file is copied into the
                                    // transfer's own working path and uploaded from there, but
                                    // only if the transfer connected and the copy exists. Without
                                    // it, the transfer uploads straight from FilePath. Both paths
                                    // create a new version.
                                    if (PrepareForOpeningWithOdma)
                                    {
                                        Trace.WriteLine("Uploading File from odma location");
                                        JoinNowFileTransfer oFileTransfer = new JoinNowFileTransfer(sOdmaItemKey, true, Common.CurrentEnvironment.User.UserName, Common.CurrentEnvironment);
                                        if (oFileTransfer.Connected)
                                        {
                                            File.Copy(FilePath, oFileTransfer.FilePath, true);

                                            if (File.Exists(oFileTransfer.FilePath))
                                            {
                                                oFileTransfer.CreateVersion = true;
                                                oFileTransfer.KillThread = false;
                                                oFileTransfer.UploadFile();
                                            }
                                        }
                                    }
                                    else
                                    {                                
                                        Trace.WriteLine("Uploading File...");
                                        JoinNowFileTransfer oFileTransfer = new JoinNowFileTransfer(Common.CurrentEnvironment.ODMAPrefix + ItemKey, true, Common.CurrentEnvironment.User.UserName, Common.CurrentEnvironment);
                                        oFileTransfer.FilePath = FilePath;
                                        oFileTransfer.CreateVersion = true;     // always create version on insert
                                        oFileTransfer.UploadFile();
                                    }

                                    // The sequence number is the second backslash-separated part
                                    // of the document name, so a name like X\123 yields 123. If
                                    // that part is not a number, the parse error is swallowed and
                                    // -1 is returned.
                                    String sDocumentName = m_OdmaApplication.ServerObject.GetDocumentName(sOdmaItemKey).ToString();
                                    sDocumentName = sDocumentName.Split("\\".ToCharArray())[1];

                                    try
                                    {
                                        Trace.WriteLine("Parsing sequence number " + sDocumentName);
                                        iReturnVal = int.Parse(sDocumentName);
                                    }
                                    catch
                                    {
                                    }

                                    Trace.WriteLine("Returning sequence number " + iReturnVal.ToString());
                                    Trace.Flush();
                                    Cursor.Current = Cursors.Default;
                                    return iReturnVal;
                                }
                                else
                                {
                                    Trace.WriteLine("Item not inserted!");
                                }
                            }
                            else
                            {
                                iReturnVal = -1;
                            }
                        }
                        else
                        {
                            Trace.WriteLine("Referenced file (" + FilePath + ") does not exist, so it can't be inserted into Dorneno");
                        }
                    }
                    // Reached by the paths that fall through after a cancel, a failed insert or a
                    // missing file. It clears ItemKey, so a key reserved by the SaveAs path is not
                    // handed back when nothing was stored.
                    ItemKey = String.Empty;
                    Trace.Flush();
                    Cursor.Current = Cursors.Default;
                }
                return -1;
            }
        }

        /// <summary>
        /// Uploads a file over an existing item without creating a new version. The upload runs on
        /// a new thread, and true is returned as soon as that thread starts, so true does not mean
        /// the upload finished or succeeded. False means not ready, not licensed, a missing file,
        /// or an exception while starting the thread.
        /// </summary>
        public bool UploadFile(String FilePath, String ItemKey)
        {
            bool bReturnVal = false;
            if (ReadyForUse() && !InvalidLicense)
            {            
                if (File.Exists(FilePath))
                {
                    try
                    {                    
                        if (ReadyForUse())
                        {
                            Trace.WriteLine("Uploading " + FilePath);
                            JoinNowFileTransfer oFileTransfer = new JoinNowFileTransfer(Common.CurrentEnvironment.ODMAPrefix + ItemKey, true, Common.CurrentEnvironment.User.UserName, Common.CurrentEnvironment);

                            oFileTransfer.FilePath = FilePath;
                            oFileTransfer.CreateVersion = false;
                            System.Threading.ThreadStart oUploadThreadStart = new System.Threading.ThreadStart(oFileTransfer.UploadFile);
                            System.Threading.Thread oUploadThread = new System.Threading.Thread(oUploadThreadStart);
                            Trace.WriteLine("Upload thread starting");
                            oUploadThread.Start();
                            return true;
                        }
                        else
                        {
                            Trace.WriteLine("OfficeLink Object not ready");
                        }
                    }
                    catch (Exception ex)
                    {
                        Trace.WriteLine("Error uploading file: " + ex.Message);
                    }                

                }
                else
                {
                    Trace.WriteLine(FilePath + " does not exist");
                }

            }
            return bReturnVal;
        }

        /// <summary>
        /// Returns an item's data as XML for mail merge. Rows picked earlier through
        /// SelectRelatedItem are used first. Only when m_sr has nothing for this type and key does
        /// it query the server for the item, excluding deleted ones. Empty when either argument is
        /// empty, nothing is found, or on error.
        /// </summary>
        public String GetMailMergeInfo(String sKey, String sItemType)
        {
            String sReturnVal = String.Empty;
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    if ((sKey.Length > 0) && (sItemType.Length > 0))
                    {
                        DataSet dsItem = null;
                        if (m_sr != null)
                        {
                            // GetRows looks up the rows stored by SelectRelatedItem for this type
                            // and key. A null result falls back to the server query below.
                            dsItem = m_sr.GetRows(sItemType, sKey);
                        }                    

                        if ((m_sr == null) || (dsItem == null))
                        {
                            if (m_OdmaApplication != null)
                            {
                                // Single quotes in the key are doubled so the key stays inside the
                                // filter literal; O'Neil becomes 'O''Neil'.
                                dsItem = m_OdmaApplication.ServerObject.GetListItems("A.*", "ITEM_KEY = '" + sKey.Replace("'", "''") + "' AND ITEM_DELETED IS NULL", String.Empty, false);
                            }
                        }

                        if (dsItem != null)
                        {
                            sReturnVal = this.ExtractMailMerge(dsItem);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Error retrieving mail merge data: " + ex.Message);
            }
            return sReturnVal;
        }

        /// <summary>
        /// Caps the search at 50 results.
        /// </summary>
        public String SearchDocuments(String sBookType, String sBookKey, String sQuery)
        {
            if (InvalidLicense)
            {
                return String.Empty;
            }

            return this.SearchDocuments(sBookType, sBookKey, sQuery, 50);
        }

        /// <summary>
        /// Returns the server's search result as a string. The book type and book key must both be
        /// non-empty; otherwise an empty string is returned without a server call.
        /// </summary>
        public String SearchDocuments(String sBookType, String sBookKey, String sQuery, long lMaxResults)
        {
            String sReturnVal = String.Empty;

            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    if ((sBookType.Length > 0) && (sBookKey.Length > 0) && (m_OdmaApplication != null))
                    {
                        sReturnVal = m_OdmaApplication.ServerObject.SearchDocuments(
                            sBookType, sBookKey, sQuery, lMaxResults).ToString();
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }

            return sReturnVal;
        }

        /// <summary>
        /// Asks the server for the item's XML directly, without consulting m_sr. It needs a
        /// successful login and non-empty key and type.
        /// </summary>
        public String GetMailMergeInfoEx(String sKey, String sItemType)
        {
            String sReturnVal = String.Empty;

            try
            {
                if (ReadyForUse() && (sKey.Length > 0) && (sItemType.Length > 0))
                {
                    if (m_OdmaApplication != null)
                    {
                        sReturnVal = m_OdmaApplication.ServerObject.GetItemXml(sKey, sItemType, true);
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }

            return sReturnVal;
        }

        /// <summary>
        /// Serialises the DataSet to XML without schema, reloads it, and returns the inner XML of
        /// the document's first child node. The outer element is dropped and its children come back
        /// as a fragment. Empty when linking is disabled, the DataSet has no tables, or serialising
        /// fails.
        /// </summary>
        private String ExtractMailMerge(DataSet dsItem)
        {
            if (!InvalidLicense)
            {
                try
                {
                    if (dsItem.Tables.Count > 0)
                    {
                        XmlDocument xml = new XmlDocument();
                        StringWriter w = new StringWriter();
                        dsItem.WriteXml(w, XmlWriteMode.IgnoreSchema);
                        xml.LoadXml(w.ToString());

                        if (xml.ChildNodes.Count > 0)
                        {
                            return xml.ChildNodes[0].InnerXml;
                        }
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine("Error translating item data to XML: " + ex.Message);
                }
            }

            return String.Empty;
        }

        /// <summary>
        /// Returns the named column's value as a right-trimmed string. It returns an empty string
        /// when the row is null, the column doesn't exist, or anything throws. A DBNull value also
        /// comes back empty, because DBNull.ToString returns an empty string.
        /// </summary>
        internal static String GetStringFromRow(DataRow dr, String sColumnName)
        {
            try
            {
                if (dr != null)
                {
                    int iColumnIndex = dr.Table.Columns.IndexOf(sColumnName);
                    if ((iColumnIndex >= 0) && (dr[iColumnIndex] != null))
                    {
                        return dr[iColumnIndex].ToString().TrimEnd();
                    }
                }
            }
            catch
            {
            }
            return String.Empty;
        }
        
        /// <summary>
        /// Passes the request to the server for the blob items of a document and process. Empty
        /// when not ready, not licensed, or on error.
        /// </summary>
        public String GetBlobItems(String sDocumentKey, String sProcessName)
        {        
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    return m_OdmaApplication.ServerObject.GetBlobItems(sDocumentKey, sProcessName);
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return String.Empty;
        }

        /// <summary>
        /// Gives callers the live server connection, logging in first if needed. Unlike most
        /// members, it does not consult InvalidLicense. Null when login fails.
        /// </summary>
        public ServerConn DornenoDirectServerConnection
        {
            get
            {
                try
                {
                    if (ReadyForUse())
                    {
                        return m_OdmaApplication.ServerObject;
                    }
                }
                catch (Exception ex)
                {
                    Trace.Write(ex);
                }
                return null;
            }
        }

        public bool AllowMultipleLinkedItems
        {
            get
            {
                return m_bAllowMultipleLinkedItems;
            }
            set
            {
                m_bAllowMultipleLinkedItems = value;
            }
        }

        /// <summary>
        /// Looks up the pick-list table behind a field of a book and returns its rows as
        /// value|display pairs joined by the character U+0001. Empty when not ready, not licensed,
        /// or when no table is found.
        /// </summary>
        public String GetTableValues(String sBookKey, String sFieldName)
        {
            if (ReadyForUse() && !InvalidLicense)
            {
                String[][] saTableValues = GetTableValuesInternal(m_OdmaApplication, sBookKey, sFieldName);
                
                return this.TableArrayToChar1SeparatedString(saTableValues);
            }
            return String.Empty;
        }

        /// <summary>
        /// Returns the rows of a table by its key at the given level. At deeper levels,
        /// sUpperLevelValues is passed on as the values of the levels above.
        /// </summary>
        public String GetTableValuesEx(String sTableKey, int iTableLevel, String[] sUpperLevelValues)
        {
            if (ReadyForUse() && !InvalidLicense)
            {
                String[][] saTableValues = null;

                // Level 0 always sends null upper-level values, whatever the caller passed.
                if (iTableLevel == 0)
                {
                    saTableValues = GetTableValuesFromTableKey(m_OdmaApplication, sTableKey, 0, null);
                }
                else
                {
                    saTableValues = GetTableValuesFromTableKey(m_OdmaApplication, sTableKey, iTableLevel, sUpperLevelValues);
                }

                return this.TableArrayToChar1SeparatedString(saTableValues);
            }
            return String.Empty;
        }

        /// <summary>
        /// Joins each row's first two entries as value|display and separates rows with the
        /// character U+0001. For example, rows {1, One} and {2, Two} become 1|One, then U+0001,
        /// then 2|Two. Null or empty input gives an empty string, and entries beyond the second are
        /// ignored.
        /// </summary>
        private String TableArrayToChar1SeparatedString(String[][] saTableValues)
        {
            if ((saTableValues != null) && (saTableValues.Length > 0))
            {
                StringBuilder sbTableValues = new StringBuilder();

                foreach (String[] saTableRow in saTableValues)
                {
                    if (sbTableValues.Length > 0)
                    {
                        sbTableValues.Append('\x1');
                    }

                    sbTableValues.Append(saTableRow[0] + "|" + saTableRow[1]);
                }

                return sbTableValues.ToString();            
            }

            return String.Empty;
        }

        /// <summary>
        /// Finds the item-profile row whose FIELD matches sFieldName, ignoring case, and loads the
        /// table named in its TABLE_KEY. Every row is scanned, so if several rows match, the last
        /// one with a non-empty table key wins. Returns null when nothing matches or on error.
        /// </summary>
        internal static String[][] GetTableValuesInternal(DornenoOdmaClass oOdmaApp, String sBookKey, 
            String sFieldName)
        {
            String[][] saTableValues = null;

            try
            {
                DataSet dsItemProfile;
                // The cached profile is reused only for the same book key, compared without regard
                // to case. A different book replaces the static cache for all instances.
                if ((m_dsCacheItemProfile == null) || (String.Compare(sBookKey, m_sCacheBookKey, true) != 0))
                {
                    dsItemProfile = oOdmaApp.ServerObject.GetItemProfile(sBookKey, false, true);
                    m_dsCacheItemProfile = dsItemProfile;
                    m_sCacheBookKey = sBookKey;
                }
                else
                {
                    dsItemProfile = m_dsCacheItemProfile;
                }

                if ((dsItemProfile != null) && (dsItemProfile.Tables.Count > 0))
                {
                    int iFieldColumnIndex = dsItemProfile.Tables[0].Columns.IndexOf("FIELD");
                    int iTableKeyColumnIndex = dsItemProfile.Tables[0].Columns.IndexOf("TABLE_KEY");

                    for (int x = 0; x < dsItemProfile.Tables[0].Rows.Count; x++)
                    {
                        DataRow dr = dsItemProfile.Tables[0].Rows[x];
                        String sFieldSearch = Common.ConvertNull(dr[iFieldColumnIndex]).TrimEnd();

                        if (String.Compare(sFieldName, sFieldSearch, true) == 0)
                        {
                            String sTableKey = Common.ConvertNull(dr[iTableKeyColumnIndex]).TrimEnd();
                            if (sTableKey.Length > 0)
                            {
                                saTableValues = GetTableValuesFromTableKey(oOdmaApp, sTableKey, 0, null);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex.Message);
            }

            return saTableValues;
        }

        /// <summary>
        /// Fetches one level of a table and turns each row into a {value, display} pair. The key
        /// USERMENU, in any case, is read from USRINFO; every other key is read from TABLECON.
        /// Returns null when the server returns no rows.
        /// </summary>
        private static String[][] GetTableValuesFromTableKey(DornenoOdmaClass oOdmaApp, String sTableKey, int iTableLevel, String[] sPrevValues)
        {
            String[][] saTableValues = null;

            String sSource = "TABLECON";
            if (String.Compare(sTableKey, "USERMENU", true) == 0)
            {
                sSource = "USRINFO";
            }

            // A single empty upper-level value is treated as no values at all, so a request with
            // [""] is sent like one without upper values.
            if ((sPrevValues != null) && (sPrevValues.Length == 1) && (sPrevValues[0].Length == 0))
            {
                sPrevValues = null;
            }

            Hashtable htPrevValues = null;
            if ((sPrevValues != null) && (sPrevValues.Length > 0))
            {
                // Upper-level values are keyed from 1, not 0, so ["A", "B"] becomes {1: A, 2: B}.
                htPrevValues = new Hashtable(sPrevValues.Length);
                for (int x = 0; x < sPrevValues.Length; x++)
                {
                    htPrevValues[x + 1] = sPrevValues[x];
                }
            }

            // Each call goes to the server; only the item profile, not the table itself, is cached
            // in this class.
            DataSet dsTable = oOdmaApp.ServerObject.GetTable(sTableKey, sSource, String.Empty, false, iTableLevel, htPrevValues, String.Empty, false);

            if ((dsTable != null) && (dsTable.Tables.Count > 0) && (dsTable.Tables[0].Rows.Count > 0))
            {
                saTableValues = new String[dsTable.Tables[0].Rows.Count][];

                int x = 0;
                int iValueColoumn = dsTable.Tables[0].Columns.IndexOf("VALUEMEMBER");
                int iDisplayMember = dsTable.Tables[0].Columns.IndexOf("DISPLAYMEMBER");

                foreach (DataRow dr in dsTable.Tables[0].Rows)
                {
                    String sTableValue = Common.ConvertNull(dr[iValueColoumn]).TrimEnd();
                    String sDisplayValue = Common.ConvertNull(dr[iDisplayMember]).TrimEnd();

                    // A missing half of the pair is copied from the other. Value "" with display
                    // Red gives {Red, Red}, and both empty stays {"", ""}.
                    if ((sTableValue.Length == 0) && (sDisplayValue.Length > 0))
                    {
                        sTableValue = sDisplayValue;
                    }
                    else if ((sTableValue.Length > 0) && (sDisplayValue.Length == 0))
                    {
                        sDisplayValue = sTableValue;
                    }

                    saTableValues[x] = new String[2] { sTableValue, sDisplayValue };

                    x++;
                }
            }

            return saTableValues;
        }

        /// <summary>
        /// Returns the addresses related to an item, paired with the item's own contacts where the
        /// two are linked. An address appears once per shared contact as address|contact; an
        /// address with no shared contact appears alone. Example: an item with addresses A1 and A2
        /// and contact C1, where A1's contacts are C1 and C9 and A2 has none, gives A1|C1 and A2.
        /// Returns null when there are no addresses, when not ready, or on error.
        /// </summary>
        public String[] GetRelatedAddresses(String sItemKey)
        {
            try
            {
                if (ReadyForUse() && !InvalidLicense)
                {
                    String[] saRelatedAddresses = m_OdmaApplication.ServerObject.GetRelatedItemKeys(sItemKey,
                        "ADDRESS");

                    String[] saRelatedContacts = m_OdmaApplication.ServerObject.GetRelatedItemKeys(sItemKey,
                        "CONTACT");

                    if (saRelatedAddresses != null)
                    {
                        if (saRelatedContacts != null)
                        {
                            ArrayList alReturnContacts = new ArrayList();
                            for (int x = 0; x < saRelatedAddresses.Length; x++)
                            {
                                // Each address costs one more server call to fetch its own
                                // contacts.
                                String[] saRelatedContactsPerAddress = m_OdmaApplication.ServerObject.GetRelatedItemKeys(saRelatedAddresses[x], "CONTACT");

                                bool bAdditionDone = false;
                                if (saRelatedContactsPerAddress != null && (saRelatedContactsPerAddress.Length > 0))
                                {
                                    // This address has at least one related contact
                                    // There may be a combination of the current given contact (s) and this address                        
                                    for (int y = 0; y < saRelatedContactsPerAddress.Length; y++)
                                    {
                                        if (Array.IndexOf(saRelatedContacts, saRelatedContactsPerAddress[y]) >= 0)
                                        {
                                            // This is a combination of address and one of the contacts
                                            alReturnContacts.Add(saRelatedAddresses[x] + "|" + saRelatedContactsPerAddress[y]);
                                            bAdditionDone = true;
                                        }
                                    }
                                }

                                if (!bAdditionDone)
                                {
                                    // We didn't manage to add the address in combination with a related contact
                                    alReturnContacts.Add(saRelatedAddresses[x]);
                                }
                            }

                            // ToArray with the string type produces a String[], so the cast holds.
                            return (String[])alReturnContacts.ToArray(sItemKey.GetType());
                        }
                        else
                        {
                            // When the contact lookup returns null, the addresses are returned
                            // without any pairing.
                            return saRelatedAddresses;
                        }
                    }
                    
                }  
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return null;
        }

        /// <summary>
        /// Describes every configured environment as XML: an ENVIRONMENTS root with one ENVIRONMENT
        /// per entry, each holding DESCRIPTION, ODMAPREFIX and ACTIVE as 1 or 0. No login is
        /// needed. Empty on error.
        /// </summary>
        public String Environments
        {
            get
            {
                String sReturnVal = String.Empty;
                try
                {
                    EnvironmentCollection ec = Common.Environments;
                    XmlNode EnvironmentNode = null;
                    XmlNode DescriptionNode = null;
                    XmlNode OdmaPrefixNode = null;
                    XmlNode ActiveNode = null;
                    XmlDocument XmlDoc = new XmlDocument();

                    XmlNode EnvironmentsNode = XmlDoc.CreateElement("ENVIRONMENTS");

                    foreach (JoinNowEnvironment jn in ec)
                    {
                        EnvironmentNode = XmlDoc.CreateElement("ENVIRONMENT");
                        DescriptionNode = XmlDoc.CreateElement("DESCRIPTION");
                        DescriptionNode.InnerText = jn.EnvironmentDescription;

                        OdmaPrefixNode = XmlDoc.CreateElement("ODMAPREFIX");
                        OdmaPrefixNode.InnerText = jn.ODMAPrefix;

                        ActiveNode = XmlDoc.CreateElement("ACTIVE");
                        ActiveNode.InnerText = jn.Active ? "1" : "0";

                        EnvironmentNode.AppendChild(DescriptionNode);
                        EnvironmentNode.AppendChild(OdmaPrefixNode);
                        EnvironmentNode.AppendChild(ActiveNode);
                        EnvironmentsNode.AppendChild(EnvironmentNode);
                    }

                    XmlDoc.AppendChild(EnvironmentsNode);

                    sReturnVal = XmlDoc.InnerXml;
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(ex);
                }
                return sReturnVal;
            }
        }

        /// <summary>
        /// Reads and switches the current environment by its ODMA prefix.
        /// </summary>
        public String ActiveEnvironment
        {
            // Returns the current environment's ODMA prefix, or an empty string on error.
            get
            {
                String sReturnVal = String.Empty;
                try
                {
                    JoinNowEnvironment oEnv = Common.CurrentEnvironment;
                    sReturnVal = oEnv.ODMAPrefix;
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(ex);
                }
                return sReturnVal;
            }
            // Switches only when the prefix resolves to a known environment; an empty or unknown
            // prefix is traced and ignored. On a switch, m_bLoggedIn is cleared so the next
            // ReadyForUse logs in against the new environment. The static license result is not
            // touched here.
            set
            {
                try
                {
                    if (value.Length > 0)
                    {
                        JoinNowEnvironment NewEnv = DornenoOdmaClass.GetEnvironmentFromOdmaPrefix(value);

                        if (NewEnv == null)
                        {
                            Trace.WriteLine("Invalid ODMA Prefix: " + value);
                        }
                        else
                        {
                            Common.CurrentEnvironment = NewEnv;
                            m_bLoggedIn = false;
                        }
                    }
                    else
                    {
                        Trace.WriteLine("Set Empty ODMA Prefix");
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(ex);
                }
            }
        }

        /// <summary>
        /// Reads AddressContactLookup from the current user's registry settings, and only the exact
        /// string 1 means true. A missing key or value, or a value that is not a string, gives
        /// false.
        /// </summary>
        internal bool AddressContactLookup
        {
            get 
            {
                try
                {
                    RegistryKey oRegKey = Registry.CurrentUser.OpenSubKey(@"Software\VB and VBA Program Settings\DornenoDirect\Config", false);
                    String sAddressContactLookup = oRegKey.GetValue("AddressContactLookup") as String;

                    if (sAddressContactLookup == "1")
                    {
                        return true;
                    }
                    return false;
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(ex.Message);
                }

                return false;
            }
        }
    }
}
