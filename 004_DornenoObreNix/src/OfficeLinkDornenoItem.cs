using System;
using System.Data;
using System.Diagnostics;
using System.Text;
using System.Xml;

using JoinNow;

using FenbeTra;

namespace Dorneno.ObreNix
{
    /// <summary>
    /// One file of the office link as an item on the server: the blob (the file) under a document,
    /// the document carrying the metadata of the XML and the links to address, contact and folder.
    /// </summary>
    internal class OfficeLinkDornenoItem
    {
        String m_sItemKey;
        String m_sDocumentKey;
        String m_sBookKey;
        String m_sAddressKey;
        String m_sContactKey;
        String m_sFolderKey;
        XmlDocument m_xmlMetaData;

        public OfficeLinkDornenoItem(String sItemKey, String sDocumentKey, String sBookKey, String sAddressKey,
            String sContactKey, String sFolderKey, XmlDocument xmlMetaData)
        {
            m_sItemKey = sItemKey ?? String.Empty;
            m_sDocumentKey = sDocumentKey ?? String.Empty;
            m_sBookKey = sBookKey ?? String.Empty;
            m_sAddressKey = sAddressKey ?? String.Empty;
            m_sContactKey = sContactKey ?? String.Empty;
            m_sFolderKey = sFolderKey ?? String.Empty;
            m_xmlMetaData = xmlMetaData;
        }

        public DornenoOdmaClass Application { get; set; }

        public OfficeLinkSelectedRows SelectedRows { get; set; }

        public String Extension { get; set; } = String.Empty;

        /// <summary>
        /// Registers the file: a new document under the book (unless an existing document was
        /// chosen) with the metadata and links, and the blob under it. False when the server refused.
        /// </summary>
        public bool InsertItem()
        {
            try
            {
                StringBuilder sbXml = new StringBuilder("<ITEMS>\r\n");
                if (m_sDocumentKey.Length == 0)
                {
                    m_sDocumentKey = Common.DornenoGetUID();
                    sbXml.Append("<ITEM>\r\n");
                    sbXml.Append("  <ITEM_KEY>" + m_sDocumentKey + "</ITEM_KEY>\r\n");
                    sbXml.Append("  <IT_PARENT_KEY>" + mdlGlobal.XMLEncode(m_sBookKey) + "</IT_PARENT_KEY>\r\n");
                    sbXml.Append("  <ITEMTYPE_KEY>DOCUMENT</ITEMTYPE_KEY>\r\n");
                    sbXml.Append("  <IT_SEQUENCE>%NEWSEQUENCE%</IT_SEQUENCE>\r\n");
                    sbXml.Append("  <ITEM_CREATED>%NOW%</ITEM_CREATED>\r\n");
                    sbXml.Append("  <ITEM_CREATED_BY>" + mdlGlobal.XMLEncode(Common.CurrentEnvironment.User.UserName.ToUpper().TrimEnd()) + "</ITEM_CREATED_BY>\r\n");
                    sbXml.Append(MetaDataFields() + LinkFields());
                    sbXml.Append("</ITEM>\r\n");
                }
                sbXml.Append("<ITEM>\r\n");
                sbXml.Append("  <ITEM_KEY>" + mdlGlobal.XMLEncode(m_sItemKey) + "</ITEM_KEY>\r\n");
                sbXml.Append("  <IT_PARENT_KEY>" + mdlGlobal.XMLEncode(m_sDocumentKey) + "</IT_PARENT_KEY>\r\n");
                sbXml.Append("  <ITEMTYPE_KEY>BLOB</ITEMTYPE_KEY>\r\n");
                sbXml.Append("</ITEM>\r\n</ITEMS>");

                Application.ServerObject.InsertItem(sbXml.ToString(), Extension);
                return true;
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            return false;
        }

        /// <summary>Writes the metadata and the links into the blob's document.</summary>
        public void UpdateItem()
        {
            Application.ServerObject.UpdateFile(m_sDocumentKey, "<ITEM>\r\n" + MetaDataFields() + LinkFields() + "</ITEM>");
        }

        /// <summary>Writes the metadata into the blob itself.</summary>
        public void UpdateBlobItem()
        {
            Application.ServerObject.UpdateFile(m_sItemKey, "<ITEM>\r\n" + MetaDataFields() + "</ITEM>");
        }

        /// <summary>Each element under the metadata's root, as a field of the item.</summary>
        String MetaDataFields()
        {
            StringBuilder sbFields = new StringBuilder();
            if ((m_xmlMetaData != null) && (m_xmlMetaData.DocumentElement != null))
            {
                foreach (XmlNode oNode in m_xmlMetaData.DocumentElement.ChildNodes)
                {
                    if (oNode.NodeType == XmlNodeType.Element)
                    {
                        sbFields.Append("  " + oNode.OuterXml + "\r\n");
                    }
                }
            }
            return sbFields.ToString();
        }

        /// <summary>
        /// The address (with its contact) in COMPANY and the folder (with its tab, "folder|tab") in
        /// TEXT2, as the save form links them; the text is the one of the rows picked, if any.
        /// </summary>
        String LinkFields()
        {
            String sFields = String.Empty;
            if (m_sAddressKey.Length > 0)
            {
                sFields += "  <COMPANY KEY='" + mdlGlobal.XMLEncode(m_sAddressKey) + "'";
                if (m_sContactKey.Length > 0)
                {
                    sFields += " ADDRESSCONTACTLINK='" + mdlGlobal.XMLEncode(m_sContactKey) + "'";
                }
                sFields += ">" + mdlGlobal.XMLEncode(SelectedText("ADDRESS", m_sAddressKey, "COMPANY")) + "</COMPANY>\r\n";
            }
            if (m_sFolderKey.Length > 0)
            {
                String[] saFolder = m_sFolderKey.Split(new char[] { '|' }, 2);
                sFields += "  <TEXT2 KEY='" + mdlGlobal.XMLEncode(saFolder[0]) + "'";
                if (saFolder.Length > 1)
                {
                    sFields += " FOLDERTAB='" + mdlGlobal.XMLEncode(saFolder[1]) + "'";
                }
                sFields += ">" + mdlGlobal.XMLEncode(SelectedText("FOLDER", saFolder[0], "TEXT2")) + "</TEXT2>\r\n";
            }
            return sFields;
        }

        String SelectedText(String sItemType, String sKey, String sField)
        {
            DataSet dsRows = (SelectedRows == null) ? null : SelectedRows.GetRows(sItemType, sKey);
            return (dsRows == null) ? String.Empty : DornenoOfficeFile.GetStringFromRow(dsRows.Tables[0].Rows[0], sField);
        }
    }
}
