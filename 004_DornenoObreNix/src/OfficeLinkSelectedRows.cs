using System;
using System.Collections;
using System.Data;

namespace Dorneno.ObreNix
{
    /// <summary>
    /// The rows the user picked in the related-item selector, per item type, so that mail merge and
    /// new items can use them without asking the server again.
    /// </summary>
    internal class OfficeLinkSelectedRows
    {
        Hashtable m_htRows = new Hashtable(StringComparer.OrdinalIgnoreCase);

        public OfficeLinkSelectedRows()
        {
        }

        /// <summary>Keeps the rows of one selection; a later selection of the same type adds to it.</summary>
        public void AddRows(String sItemType, DataSet dsRows)
        {
            if ((dsRows == null) || (dsRows.Tables.Count == 0))
            {
                return;
            }

            DataTable dtKept = m_htRows[sItemType.Trim()] as DataTable;
            if (dtKept == null)
            {
                m_htRows[sItemType.Trim()] = dsRows.Tables[0].Copy();
            }
            else
            {
                dtKept.Merge(dsRows.Tables[0], false, MissingSchemaAction.Add);
            }
        }

        /// <summary>The kept rows of this type whose ITEM_KEY is the key, or null when there are none.</summary>
        public DataSet GetRows(String sItemType, String sKey)
        {
            DataTable dtKept = m_htRows[sItemType.Trim()] as DataTable;
            if ((dtKept == null) || !dtKept.Columns.Contains("ITEM_KEY"))
            {
                return null;
            }

            DataTable dtFound = dtKept.Clone();
            foreach (DataRow dr in dtKept.Rows)
            {
                if (DornenoOfficeFile.GetStringFromRow(dr, "ITEM_KEY") == sKey.TrimEnd())
                {
                    dtFound.ImportRow(dr);
                }
            }

            if (dtFound.Rows.Count == 0)
            {
                return null;
            }

            DataSet dsFound = new DataSet();
            dsFound.Tables.Add(dtFound);
            return dsFound;
        }
    }
}
