using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using CsDMod;
using P30DModEditor.Utils;

namespace P30DModEditor
{
    /// <summary>
    /// compares the loaded data model with a reference data model chosen by the user and writes
    /// the differences into a csv file beside the loaded data model
    /// </summary>
    public class CCompareDMod
    {
        private readonly CDModGUI m_DModGUI;
        private readonly Form m_frmParent;
        private readonly Dictionary<dataModel.CMPKey, dataModel.CMPDescr> m_DictBaseDMod;

        public CCompareDMod(CDModGUI _DModGUI, Form _frmParent, Dictionary<dataModel.CMPKey, dataModel.CMPDescr> _DictBaseDMod)
        {
            m_DModGUI = _DModGUI;
            m_frmParent = _frmParent;
            m_DictBaseDMod = _DictBaseDMod;
        }

        public int executeCompare()
        {
            string strReference;
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Title = P30DMEdt.ResourceManager.GetString("DLGOpenFileDlgTitle");
                dlg.Filter = P30DMEdt.ResourceManager.GetString("DLGDataModel") + " (g*.6??, g*.5??)|g?x?????.6??;g?x?????.5??|"
                             + P30DMEdt.ResourceManager.GetString("DLGallFiles") + "|*.*";
                if (dlg.ShowDialog(m_frmParent) != DialogResult.OK)
                {
                    return -1;
                }
                strReference = dlg.FileName;
            }
            return executeCompare(strReference);
        }

        /// <summary>
        /// returns the number of differences, or &lt; 0 when the reference can't be read or the file can't be written
        /// </summary>
        public int executeCompare(string _strReference)
        {
            dataModel referenceDMod = new dataModel();
            referenceDMod.AllowFreeDModName = true;
            if (referenceDMod.readDMod(_strReference, 1) < 0)
            {
                new MyMsgBox(m_frmParent).Show(P30DMEdt.ResourceManager.GetString("MSGNotAValidDModFile") + ":\n" + _strReference,
                                               P30DMEdt.ResourceManager.GetString("MSGError"), MessageBoxIcon.Error);
                return -1;
            }
            List<string[]> differences = new List<string[]>();
            new CsDMod.Uti.CompareDmd(m_DModGUI.getDModLink(), referenceDMod).Compare(differences);

            string strOut = m_DModGUI.getDModSpec() + "_Compare.csv";
            string strError;
            int iRet = new CPrintUtilities(m_frmParent).PrintAsCsvFile(strOut, differences, Path.GetFileName(_strReference), 1,
                                                                      new string[] { "Address", "Item", "Current", "Reference" }, out strError);
            if (iRet != 0)
            {
                new MyMsgBox(m_frmParent).Show(strError, P30DMEdt.ResourceManager.GetString("MSGError"), MessageBoxIcon.Error);
                return -2;
            }
            new MyMsgBox(m_frmParent).Show(P30DMEdt.ResourceManager.GetString("MSGPrintFileCreated") + ":\n" + strOut,
                                           P30DMEdt.ResourceManager.GetString("MSGInfo"), MessageBoxIcon.Information);
            return differences.Count;
        }
    }
}
