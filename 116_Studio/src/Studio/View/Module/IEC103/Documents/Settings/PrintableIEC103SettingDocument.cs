namespace Studio.View.Module.IEC103.Documents.Settings
{
    using System;
    using System.Linq;
    using System.Windows.Forms;
    using Melrovex.Print.Components;
    using Melrovex.TLV.Tree;
    using Studio.Data.Driver;
    using Studio.Data.Library;
    using Studio.View.Module.Document;
    using Studio.View.Module.Document.SettingsDocumentPrint;

    /// <summary>
    /// Print document for IEC 103 settings: a setting with several value lines is printed with every
    /// line, the continuation lines under the first one.
    /// </summary>
    public class PrintableIEC103SettingDocument : PrintableFileSettingDocument
    {
        public PrintableIEC103SettingDocument(IFileProxy fileProxy, ImageList dataImageList, TreeNodeAdv rootItem)
            : base(fileProxy, dataImageList, rootItem)
        {
        }

        protected override string PrintNode(SettingsDocumentBaseItem itm, ISetting setting, PrintableTreeNode node)
        {
            if (itm.FullValuePresentation == null || itm.FullValuePresentation.Count() < 2)
            {
                return base.PrintNode(itm, setting, node);
            }
            string separator = Environment.NewLine + "\t";
            return string.Format("{0}: {1}:\t{2}\t{3}", itm.Address, itm.Name.Trim(), string.Join(separator, itm.FullValuePresentation.Select(x => x.Trim())), itm.UserNote);
        }
    }
}
