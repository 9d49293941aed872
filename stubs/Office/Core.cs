// Stand-in for the Office object model (no host program): shared types of Microsoft.Office.Core.
// Document properties are kept in memory on the document that owns them.
using System;
using System.Collections.Generic;

namespace Microsoft.Office.Core
{
    public enum MsoTriState
    {
        msoTrue = -1,
        msoFalse = 0,
    }

    public enum MsoDocProperties
    {
        msoPropertyTypeString = 4,
    }

    /// <summary>A document's custom properties, looked up by name ignoring case.</summary>
    public class DocumentProperties
    {
        private readonly List<DocumentProperty> m_lstProperties = new List<DocumentProperty>();

        internal DocumentProperties()
        {
        }

        /// <summary>Throws ArgumentException when no property has that name.</summary>
        public DocumentProperty this[string Name]
        {
            get
            {
                DocumentProperty oProperty = Find(Name);
                if (oProperty == null)
                {
                    throw new ArgumentException("No document property is named '" + Name + "'.", "Name");
                }
                return oProperty;
            }
        }

        /// <summary>The content link is not kept: the property holds the given value.</summary>
        public DocumentProperty Add(string Name, bool LinkToContent, MsoDocProperties Type, object Value)
        {
            if (string.IsNullOrEmpty(Name))
            {
                throw new ArgumentException("A document property needs a name.", "Name");
            }
            if (Find(Name) != null)
            {
                throw new ArgumentException("A document property named '" + Name + "' already exists.", "Name");
            }

            DocumentProperty oProperty = new DocumentProperty(this, Name, Value);
            m_lstProperties.Add(oProperty);
            return oProperty;
        }

        internal void Remove(DocumentProperty oProperty)
        {
            m_lstProperties.Remove(oProperty);
        }

        private DocumentProperty Find(string sName)
        {
            return m_lstProperties.Find(p => string.Equals(p.m_sName, sName, StringComparison.OrdinalIgnoreCase));
        }
    }

    public class DocumentProperty
    {
        private readonly DocumentProperties m_Owner;
        internal readonly string m_sName;

        internal DocumentProperty(DocumentProperties oOwner, string sName, object oValue)
        {
            m_Owner = oOwner;
            m_sName = sName;
            Value = oValue;
        }

        public object Value { get; set; }

        /// <summary>Removes the property from the document it belongs to.</summary>
        public void Delete()
        {
            m_Owner.Remove(this);
        }
    }
}
