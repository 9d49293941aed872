// Stand-in for the document server (runs on this machine only): the web methods the office link
// (Dorneno.ObreNix) calls. The link library's licence is served as a licence server that always
// refuses: LinkLibraryDisabled says disabled, whatever the store holds.
using System;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Xml.Linq;

namespace DocumentServerStandIn
{
    public partial interface IDornenoDirect
    {
        [OperationContract(Action = Ns + "LinkLibraryDisabled")]
        [return: MessageParameter(Name = "LinkLibraryDisabledResult")]
        bool LinkLibraryDisabled();

        [OperationContract(Action = Ns + "GetItemXml")]
        [return: MessageParameter(Name = "GetItemXmlResult")]
        string GetItemXml(string itemKey, string itemType, bool includeChildren);
    }

    public sealed partial class DornenoDirect
    {
        public bool LinkLibraryDisabled() => true;

        /// <summary>
        /// The stored item's metadata, with the items stored under it when children are asked for.
        /// The store keeps no item types, so the type asked for selects nothing.
        /// </summary>
        public string GetItemXml(string itemKey, string itemType, bool includeChildren)
        {
            XElement item = Item(itemKey).ToXml();
            if (includeChildren)
                item.Add(new XElement("CHILDREN", Directory.GetFiles(store.ItemsDir, "*.xml")
                    .Select(f => store.Find(Path.GetFileNameWithoutExtension(f)))
                    .Where(m => m != null && m.ParentKey == itemKey).Select(m => m.ToXml())));
            return item.ToString(SaveOptions.DisableFormatting);
        }
    }
}
