// scratch only: signatures PSLLib calls, to check the MindFusion stand-in against PSLLib
using System.Collections.Generic;
using System.Drawing;
using IEC103DotNetDriver.File.Iec103;
using MindFusion.Diagramming;
using MindFusion.Diagramming.WinForms;
using Studio.Data.Driver;
using Studio.View.Module.Document;
using Studio.View.Module.IEC103.Documents.Dialogs;

namespace Studio.View.Module.Document
{
    public abstract class PSLDocument : System.Windows.Forms.UserControl
    {
        public bool mIgnoreLinkEvents;
        public bool mIgnoreNodeEvents;
        protected Diagram mDiagram;
        protected DiagramView mView;
        public abstract bool EditItem(int column, int row, out SettingsDocumentItem settingItem, bool allowEmptyValue = true);
        public abstract bool SetValueByIndex(int column, int row, int idx);
        public abstract bool SetValueByString(int column, int row, string v);
        public abstract bool GetItem(int column, int row, out SettingsDocumentItem settingItem);
        public abstract void UpdateItem(SettingsDocumentItem settingItem, bool parameterTreeChange = false);
    }
}

namespace Studio.View.Module.IEC103.Documents
{
    public class IEC103PSLDocument : PSLDocument
    {
        public override bool EditItem(int column, int row, out SettingsDocumentItem settingItem, bool allowEmptyValue = true) { settingItem = null; return false; }
        public override bool SetValueByIndex(int column, int row, int idx) { return false; }
        public override bool SetValueByString(int column, int row, string v) { return false; }
        public override bool GetItem(int column, int row, out SettingsDocumentItem settingItem) { settingItem = null; return false; }
        public override void UpdateItem(SettingsDocumentItem settingItem, bool parameterTreeChange = false) { }
        public bool BelongsToLogicGroup(int column, int row) { return false; }
        public string GetGroupNameInReferenceLanguage(int column, int row) { return null; }
        public string GetSettingNameInReferenceLanguage(int column, int row) { return null; }
        public void SetSettingValueByIndex(AIec103Setting setting, List<int> valueByIndex) { }
        public void SetSettingValueByLogicItemList(AIec103Setting setting, LogicItemList logicItems) { }
        public LogicItemList GetPossibleLogicItems(ISetting.tagDataType dataType, bool onlyEditable = true) { return null; }
        public LogicItem SelectLogicItem(PSLEquationType equationType = PSLEquationType.None) { return null; }
        public LogicItem SelectLogicItem(AIec103Setting setting) { return null; }
        public int SelectFlipFlop() { return 0; }
        public void UpdateLinkingCapabilities(params DiagramNode[] nodes) { }
    }
}
