/*
 * Upgrades an XML document of external editor settings rooted at filesManager.
 * UpdateExternalEditors checks the source and destination paths, loads the source with external
 * resolution off, rewrites it in memory and saves it to the destination. The in-memory pass first
 * walks each editor element under editors and matches it by ID against the configured editor list.
 * A match may move a default path to the new work mode, refresh its arguments or drop the editor
 * when it is flagged as removed; configured editors whose ID is absent are then appended. Next it
 * makes sure fixed file types exist under types and that relations hold the expected relatedEditor
 * and relatedType entries, and finally it rewrites relatedEditor options from configured
 * arguments. Every step changes the one XmlDocument passed between them, so later steps see
 * earlier changes.
 */
using System;
using System.IO;
using System.Xml;

namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
    /// <summary>
    ///     'External Editors' updater.
    /// </summary>
    public class ExternalEditorsUpdater
    {
        /// <summary>
        /// Attribute names. Under relations, type and relatedType carry extension and protocolType
        /// as attributes; under types, the same words are used as child element names (see
        /// UpdateType).
        /// </summary>
        private const string AttrID = "ID";
        private const string AttrName = "name";
        private const string AttrOptions = "options";
        private const string AttrProtocolType = "protocolType";
        private const string AttrExtension = "extension";
        private const string AttrShortcut = "shortcut";
        private const string AttrEditable = "editable";
        private const string AttrBuildIn = "buildIn";
        private const string AttrOrder = "order";
        private const string AttrIsDefault = "isDefault";

        /// <summary>
        /// Element names of the expected layout: /filesManager/editors/editor,
        /// /filesManager/types/type and /filesManager/relations/type with relatedEditor and
        /// relatedType children.
        /// </summary>
        private const string TagNodeFilesManager = "filesManager";
        private const string TagNodeEditors = "editors";
        private const string TagNodeEditor = "editor";
        private const string TagNodeTypes = "types";
        private const string TagNodeType = "type";
        private const string TagNodeName = "name";
        private const string TagNodeExtension = "extension";
        private const string TagNodeProtocolType = "protocolType";
        private const string TagNodeRelations = "relations";
        private const string TagNodeRelatedEditor = "relatedEditor";
        private const string TagNodeRelatedType = "relatedType";
        private const string TagPath = "path";
        private const string TagArguments = "arguments";
        private const string TagWorkDirectory = "workDirectory";

        /// <summary>
        /// Fallback display names for relatedEditor entries. XPath compares them against the name
        /// attribute exactly and case-sensitively, so they must match the editor names stored in
        /// the document.
        /// </summary>
        private const string RelatedEditorDefaultBTCPx30 = "BTC Editor (Px30)";                                    

        private const string RelatedEditorDefaultIEDCEd2 = "IEC 61850 IED Configurator Ed.2";                      
        
        private const string RelatedEditorDefaultP30DMod = "Px30 Datamodel Editor";                                 
        
        private const string RelatedEditorDefaultPSLPx30 = "PSL Editor (Px30)";                                     


        /// <summary>
        /// Each file type is a triple of display name, extension and protocol type. UpdateType and
        /// the relation helpers look types up by extension plus protocol type, never by name.
        /// </summary>
        private const string TypeBTCName = "Bay Template Configurator File (BTC)";
        private const string TypeBTCExtension = ".btc";
        private const string TypeBTCProtocolType = "3";

        private const string TypeBBTName = "Bay Template Configurator File (BBT)";
        private const string TypeBBTExtension = ".bbt";
        private const string TypeBBTProtocolType = "3";

        private const string TypeBMFName = "Bay Template Configurator File (BMF)";
        private const string TypeBMFExtension = ".bmf";
        private const string TypeBMFProtocolType = "3";

        private const string TypeBCSName = "Bay Template Configurator File (BCS)";
        private const string TypeBCSExtension = ".bcs";
        private const string TypeBCSProtocolType = "3";

        private const string TypeIEDCEd2Name = "IEC 61850 Ed.2 Configuration File";
        private const string TypeIEDCEd2Extension = ".cid";
        private const string TypeIEDCEd2ProtocolType = "1";

        private const string TypeP30DModName = "Px30 Data Model File";
        /// <summary>
        /// This extension holds pattern text, but nothing here evaluates it; it is written into the
        /// document and matched in XPath as a plain literal string.
        /// </summary>
        private const string TypeP30DModExtension = ".<^[1-6][0-9][0-9]$>";
        private const string TypeP30DModProtocolType = "3";

        private const string TypeP30MenuTextFileName = "Px30 Menu Text File";
        private const string TypeP30MenuTextFileExtension = ".mtd";
        private const string TypeP30MenuTextFileProtocolType = "3";

        private const string TypeX3VName = "IEC103 Settings File";
        private const string TypeX3VExtension = ".x3v";
        private const string TypeX3VProtocolType = "3";

        /// <summary>
        /// Same name, extension and protocol type as the IEDCEd2 triple, so both locate the same
        /// type and relation nodes.
        /// </summary>
        private const string TypeCIDCourierName = "IEC 61850 Ed.2 Configuration File";
        private const string TypeCIDCourierExtension = ".cid";
        private const string TypeCIDCourierProtocolType = "1";

        /// <summary>
        /// The MCL triples differ only in protocol type, so they address two separate relation type
        /// nodes for the one extension.
        /// </summary>
        private const string TypeMCLCourierName = "IEC 61850 Configuration File";
        private const string TypeMCLCourierExtension = ".mcl";
        private const string TypeMCLCourierProtocolType = "1";

        private const string TypeMCLIEC103Name = "IEC 61850 Configuration File";
        private const string TypeMCLIEC103Extension = ".mcl";
        private const string TypeMCLIEC103ProtocolType = "3";

        private const string TypePG89PG88SettingFileName = "IEC103 PG89 & PG88 Settings File";
        private const string TypePG89PG88SettingFileExtension = ".<^[dfkmpqrstuwDFKMPQRSTUW][1-9]v$>";
        private const string TypePG89PG88SettingFileProtocolType = "3";

        /// <summary>
        /// The relatedType entry attached under the PG89/PG88 relation type node; its isDefault
        /// attribute is set from the YES value below.
        /// </summary>
        private const string RelTypePG89PG88SettingFileDSCPExtension = ".dscp";
        private const string RelTypePG89PG88SettingFileDSCPProtocolType = "3";
        private const string RelTypePG89PG88SettingFileDSCPDefault = "YES";


        /// <summary>
        /// Editor IDs compared case-insensitively with the ID attribute of editor nodes.
        /// UpgradeEditorArguments rewrites arguments only for these four, and
        /// UpgradeRelatedEditorOptions targets some of them.
        /// </summary>
        private const string EditorIdMeasurementsViewerModbus       = "MeasurementsViewer(Modbus)";
        private const string EditorIdPSLEditor_Px30                 = "PSLEditor(Px30)";
        private const string EditorIdIEC61850IEDConfigurator        = "IEC61850IEDConfigurator";
        private const string EditorIdIEC61850Ed2IEDConfigurator     = "IEC61850Ed2IEDConfigurator";

        /// <summary>
        /// Supplies the editor list and the source and target work modes; every lookup of
        /// configured editors and computed paths goes through it.
        /// </summary>
        private Configuration conf;

        public ExternalEditorsUpdater(Configuration conf)
        {
            this.conf = conf;
        }


        /// <summary>
        ///     Updates given External Editors xml document.
        /// </summary>
        /// <param name="destFilePath">XML file path to be updated. May be the same as sourceFilePath.</param>
        /// <param name="sourceFilePath">Source file path to be updated.</param>
        /// <returns>True if operation finishes successfully.</returns>
        public bool UpdateExternalEditors(string destFilePath, string sourceFilePath)
        {
            // Whitespace-only paths are rejected too, because the trimmed copy is checked as well.
            if (string.IsNullOrEmpty(sourceFilePath) || string.IsNullOrEmpty(sourceFilePath.Trim()))
            {
                ProgramLog.Error("Update source file path is null or empty.");
                return false;
            }
            // The source must exist before anything is touched, so a bad source path leaves the
            // destination in place.
            if (!File.Exists(sourceFilePath))
            {
                ProgramLog.Error(string.Format("Update source file does not exist, path: {0}.", sourceFilePath));
                return false;
            }


            if (string.IsNullOrEmpty(destFilePath) || string.IsNullOrEmpty(destFilePath.Trim()))
            {
                ProgramLog.Error("Destination file path is null or empty.");
                return false;
            }
            // An existing destination is deleted only when it names a different file. Paths are
            // compared case-insensitively through ToUpper, so "C:\a.xml" and "c:\A.XML" count as
            // the same file and that file is overwritten in place by the later Save.
            if (File.Exists(destFilePath))
            {
                if (!destFilePath.ToUpper().Equals(sourceFilePath.ToUpper()))
                {
                    try
                    {
                        // Deletion happens before the load and update, so if a later step fails,
                        // the old destination file is already gone.
                        File.Delete(destFilePath);
                    }
                    catch (Exception e)
                    {
                        ProgramLog.Error(string.Format("Unable to delete destination file. Reason: {0} Exception type: {1}.", e.Message, e.GetType()));
                        return false;
                    }
                }
            }

            ProgramLog.Log("Starting external editors xml files upgrade process.");
            ProgramLog.Log(string.Format("Old external editors file: {0}.", sourceFilePath));


            // Returns null only when loading fails; the in-memory update steps themselves do not
            // return null.
            XmlDocument outputDoc = UpdateExternalEditorsInMem(sourceFilePath);
            ProgramLog.Log("UpdateExternalEditors: Process finished.");

            if (outputDoc == null)
            {
                ProgramLog.Error("Problems during external editors xml files upgrade process. Output is null.");
                return false;
            }

            ProgramLog.Log(string.Format("Saving external editors xml, path: {0}.", destFilePath));
            try
            {
                // Save writes the whole updated document, and exceptions such as IO or access
                // errors become a false return value.
                outputDoc.Save(destFilePath);
            }
            catch (Exception e)
            {
                ProgramLog.Error(string.Format("Unable to save external editors xml. Reason: {0}, exception type: {1}.", e.Message, e.GetType()));
                return false;
            }
            return true;
        }

        /// <summary>
        /// Loads the file into a new document and hands it to the XmlDocument overload; any load
        /// exception is logged and yields null, which the caller reports as a failed upgrade.
        /// </summary>
        private XmlDocument UpdateExternalEditorsInMem(string oldExtEditorsFilePath)
        {
            XmlDocument oldExtEditorsDoc = new XmlDocument();
            // With no resolver, Load does not fetch external resources such as DTDs or entities
            // referenced from the file.
            oldExtEditorsDoc.XmlResolver = null;
            try
            {
                oldExtEditorsDoc.Load(oldExtEditorsFilePath);
            }
            catch (Exception e)
            {
                ProgramLog.Error(string.Format("Unable to load external editors data from xml file: {0}, reason: {1}, exception type: {2}.", oldExtEditorsFilePath, e.Message, e.GetType()));
                return null;
            }
            return UpdateExternalEditorsInMem(oldExtEditorsDoc);
        }

        /// <summary>
        ///     Upgrades given xmlDoc.
        /// </summary>
        /// <param name="xmlDoc">XmlDocument to be changed.</param>
        /// <returns>Updated XmlDocument.</returns>
        private XmlDocument UpdateExternalEditorsInMem(XmlDocument xmlDoc)
        {
            //select editors
            XmlNodeList editorNodes = FindEditorNodes(xmlDoc);
            // Each editor node is checked against the whole configured editor list; ProcessEditor
            // may change its path or arguments or detach it from the document.
            foreach (XmlNode editorNode in editorNodes)
            {
                ProcessEditor(xmlDoc, editorNode);
            }
            // The same node list that ProcessEditor walked is reused here. Editors dropped by
            // ProcessEditor are flagged RemovedFromLANRATEC, so the flag check in AddMissingEditors
            // stops them from being added back.
            AddMissingEditors(editorNodes, xmlDoc);

            // Types and relations are updated after the editors, so name lookups by editor ID read
            // the names of editors that were already kept or added.
            ProgramLog.Log("Updating types and relations...");
            UpdateTypesAndRelations(xmlDoc);
            ProgramLog.Log("Types and relations update process finished.");

            return xmlDoc;
        } //UpdateExternalEditorsInMem()

        /// <summary>
        /// Adds a node for each configured editor not flagged as removed whose ID does not appear
        /// among the given editor nodes. Nodes appended by AddEditor are not in this list, so two
        /// configured editors sharing an ID would both be added.
        /// </summary>
        private void AddMissingEditors(XmlNodeList editorNodes, XmlDocument xmlDoc)
        {
            foreach (ConfigurationEditor editorConf in conf.EditorsList)
            {
                if (!editorConf.RemovedFromLANRATEC && IsEditorMissing(editorNodes, editorConf))
                {
                    AddEditor(editorNodes, editorConf, xmlDoc);
                }
            }
        }

        /// <summary>
        /// Builds a complete editor element from configuration: name, path for the target work
        /// mode, an empty workDirectory and arguments, plus shortcut, editable and buildIn set to
        /// YES, an order and the ID. If /filesManager/editors is missing, nothing is attached and
        /// the editor is skipped.
        /// </summary>
        private void AddEditor(XmlNodeList editorNodes, ConfigurationEditor edConf, XmlDocument xmlDoc)
        {
            XmlNode newEditorNode = xmlDoc.CreateElement(TagNodeEditor);
            // New editors are appended under the editors node, which has to exist.
            XmlNode editorsParentNode = xmlDoc.DocumentElement.SelectSingleNode(string.Format("/{0}/{1}", TagNodeFilesManager, TagNodeEditors));
            if (editorsParentNode == null)
            {
                ProgramLog.Error(string.Format("Node '/{0}/{1}' has not been found. Editor '{2}' not added.", TagNodeFilesManager, TagNodeEditors, edConf.EditorId));
                return;
            }
            editorsParentNode.AppendChild(newEditorNode);

            // AttrName is used here as an element name; it has the same text as TagNodeName.
            XmlNode newNameNode = xmlDoc.CreateElement(AttrName);
            newNameNode.InnerText = edConf.Name;
            newEditorNode.AppendChild(newNameNode);

            XmlNode newPathNode = xmlDoc.CreateElement(TagPath);
            // The path is built for WorkModeTo, the same target path that ProcessEditor writes
            // into editors that already exist.
            newPathNode.InnerText = edConf.ConstructEditorPathInActualInstallationFolder(conf, conf.WorkModeTo);
            newEditorNode.AppendChild(newPathNode);

            XmlNode newWorkDirectoryNode = xmlDoc.CreateElement(TagWorkDirectory);
            // Assigning null InnerText leaves an empty workDirectory element.
            newWorkDirectoryNode.InnerText = null;
            newEditorNode.AppendChild(newWorkDirectoryNode);

            XmlNode newArgumentsNode = xmlDoc.CreateElement(TagArguments);
            newArgumentsNode.InnerText = edConf.Arguments;
            newEditorNode.AppendChild(newArgumentsNode);

            XmlAttribute attributeShortcut = xmlDoc.CreateAttribute(AttrShortcut);
            attributeShortcut.InnerText = "YES";
            newEditorNode.Attributes.Append(attributeShortcut);

            XmlAttribute attributeEditable = xmlDoc.CreateAttribute(AttrEditable);
            attributeEditable.InnerText = "YES";
            newEditorNode.Attributes.Append(attributeEditable);

            XmlAttribute attributeBuildIn = xmlDoc.CreateAttribute(AttrBuildIn);
            attributeBuildIn.InnerText = "YES";
            newEditorNode.Attributes.Append(attributeBuildIn);

            XmlAttribute attributeOrder = xmlDoc.CreateAttribute(AttrOrder);
            // Counted after the new node is appended, so it includes the new editor: with 3
            // existing child nodes the order becomes "4". Every child node is counted, comments
            // included.
            attributeOrder.InnerText = string.Format("{0}", editorsParentNode.ChildNodes.Count);
            newEditorNode.Attributes.Append(attributeOrder);

            XmlAttribute attributeId = xmlDoc.CreateAttribute(AttrID);
            attributeId.InnerText = edConf.EditorId;
            newEditorNode.Attributes.Append(attributeId);

            ProgramLog.Log(string.Format("New '{0}' node has been inserted. Id: '{1}', name: '{2}'.", TagNodeEditor, edConf.EditorId, edConf.Name));
        }

        /// <summary>
        /// Returns true unless some node's ID attribute equals the configured ID, ignoring case.
        /// Nodes without an ID attribute give a null value that never matches, so they never count
        /// as present.
        /// </summary>
        private bool IsEditorMissing(XmlNodeList editorNodes, ConfigurationEditor edConf)
        {
            bool missing = true;
            foreach (XmlNode editorNode in editorNodes)
            {
                string sId = editorNode.Attributes[AttrID] == null ? null : editorNode.Attributes[AttrID].Value;
                if (edConf.EditorId.Equals(sId, StringComparison.InvariantCultureIgnoreCase))
                {
                    missing = false;
                    break;
                }
            }
            return missing;
        }

        /// <summary>
        /// The order of the steps matters. Types are ensured first, then editor relations, then the
        /// relatedType entry, and options are updated last so that they also reach relatedEditor
        /// entries added just before.
        /// </summary>
        private void UpdateTypesAndRelations(XmlDocument xmlDoc)
        {
            //select types
            if (UpdateType(xmlDoc, TypeBBTName, TypeBBTExtension, TypeBBTProtocolType))
            {
                // BBT, BMF and BCS get a related editor only when their type update succeeded. The
                // editor is copied from the first relatedEditor of the .btc relation, and the BTC
                // default is used when none is found.
                UpdateEditorExtensionRelation(xmlDoc, TypeBBTProtocolType, TypeBBTExtension, TypeBTCExtension, RelatedEditorDefaultBTCPx30, string.Empty);
            }
            if (UpdateType(xmlDoc, TypeBMFName, TypeBMFExtension, TypeBMFProtocolType))
            {
                UpdateEditorExtensionRelation(xmlDoc, TypeBMFProtocolType, TypeBMFExtension, TypeBTCExtension, RelatedEditorDefaultBTCPx30, string.Empty);
            }
            if (UpdateType(xmlDoc, TypeBCSName, TypeBCSExtension, TypeBCSProtocolType))
            {
                UpdateEditorExtensionRelation(xmlDoc, TypeBCSProtocolType, TypeBCSExtension, TypeBTCExtension, RelatedEditorDefaultBTCPx30, string.Empty);
            }

            UpdateType(xmlDoc, TypeIEDCEd2Name, TypeIEDCEd2Extension, TypeIEDCEd2ProtocolType);
            UpdateType(xmlDoc, TypeP30DModName, TypeP30DModExtension, TypeP30DModProtocolType);
            // Only the menu text type is forced, so an existing name child is overwritten with
            // this name; the other types keep any name already present.
            UpdateType(xmlDoc, TypeP30MenuTextFileName, TypeP30MenuTextFileExtension, TypeP30MenuTextFileProtocolType, true);
            UpdateType(xmlDoc, TypePG89PG88SettingFileName, TypePG89PG88SettingFileExtension, TypePG89PG88SettingFileProtocolType);

            //------------------------ Editor/Extension relation ------------------------
            //Ed2 IED Configurator
            if (!IsEditorExtensionRelationDefined(xmlDoc, TypeIEDCEd2ProtocolType, TypeIEDCEd2Extension, RelatedEditorDefaultIEDCEd2))
            {
                AddEditorExtensionRelation(xmlDoc, TypeIEDCEd2ProtocolType, TypeIEDCEd2Extension, RelatedEditorDefaultIEDCEd2, string.Empty);
            }
            //Px30 Datamodel Editor
            if (!IsEditorExtensionRelationDefined(xmlDoc, TypeP30DModProtocolType, TypeP30DModExtension, RelatedEditorDefaultP30DMod))
            {
                AddEditorExtensionRelation(xmlDoc, TypeP30DModProtocolType, TypeP30DModExtension, RelatedEditorDefaultP30DMod, string.Empty);
            }
            //MTD Px30
            if (!IsEditorExtensionRelationDefined(xmlDoc, TypeP30MenuTextFileProtocolType, TypeP30MenuTextFileExtension, RelatedEditorDefaultP30DMod))
            {
                AddEditorExtensionRelation(xmlDoc, TypeP30MenuTextFileProtocolType, TypeP30MenuTextFileExtension, RelatedEditorDefaultP30DMod, string.Empty);
            }
            //PSL Editor - PG89 & PG88 Settings File
            if (!IsEditorExtensionRelationDefined(xmlDoc, TypePG89PG88SettingFileProtocolType, TypePG89PG88SettingFileExtension, RelatedEditorDefaultPSLPx30))
            {
                AddEditorExtensionRelation(xmlDoc, TypePG89PG88SettingFileProtocolType, TypePG89PG88SettingFileExtension, RelatedEditorDefaultPSLPx30, string.Empty);
            }

            //------------------------ Type/Extension relation ------------------------
            //Px30/PG89 & PG88 Settings File/DSCP
            if (!IsRelTypeExtensionRelationDefined(xmlDoc, TypePG89PG88SettingFileProtocolType, TypePG89PG88SettingFileExtension,
                                                   RelTypePG89PG88SettingFileDSCPExtension, RelTypePG89PG88SettingFileDSCPProtocolType))
            {
                AddRelTypeExtensionRelation(xmlDoc, TypePG89PG88SettingFileProtocolType, TypePG89PG88SettingFileExtension,
                                            RelTypePG89PG88SettingFileDSCPExtension, RelTypePG89PG88SettingFileDSCPProtocolType, RelTypePG89PG88SettingFileDSCPDefault);
            }



            //------------------------ Update 'options' --------------------------
            UpgradeRelatedEditorOptions(xmlDoc, TypeX3VProtocolType, TypeX3VExtension, EditorIdPSLEditor_Px30);
            // For each extension and protocol type, the options of the relatedEditor carrying that
            // editor's current name are set to the configured arguments, or to an empty string
            // when the ID is not configured.
            UpgradeRelatedEditorOptions(xmlDoc, TypeIEDCEd2ProtocolType, TypeIEDCEd2Extension, EditorIdIEC61850Ed2IEDConfigurator);
            UpgradeRelatedEditorOptions(xmlDoc, TypeMCLCourierProtocolType, TypeMCLCourierExtension, EditorIdIEC61850IEDConfigurator);
            UpgradeRelatedEditorOptions(xmlDoc, TypeMCLIEC103ProtocolType, TypeMCLIEC103Extension, EditorIdIEC61850IEDConfigurator);
            UpgradeRelatedEditorOptions(xmlDoc, TypePG89PG88SettingFileProtocolType, TypePG89PG88SettingFileExtension, EditorIdPSLEditor_Px30);
        } //UpdateTypesAndRelations()


        /// <summary>
        /// Gets the editor's display name from the document by ID (case-insensitive) and the
        /// arguments from configuration by ID (exact match). Returns false without changes when the
        /// document has no named editor with that ID; otherwise it overwrites options on every
        /// matching relatedEditor, even when none matches, and returns true.
        /// </summary>
        private bool UpgradeRelatedEditorOptions(XmlDocument xmlDoc,
                                                string protocolType,
                                                string extension,
                                                string editorId)
        {
            string editorName = FindEditorNameById(FindEditorNodes(xmlDoc), editorId);
            string arguments = string.Empty;
            ConfigurationEditor confEditor = FindConfEditorById(editorId);
            if (confEditor != null)
            {
                arguments = confEditor.Arguments;
            }
            if (string.IsNullOrEmpty(editorName))
            {
                return false;
            }

            // The match is on the name attribute, so a relatedEditor that refers to the editor
            // under another name is not updated.
            XmlNodeList editorNodeList = FindEditorExtensionRelations(xmlDoc, protocolType, extension, editorName);

            //set 'options' attribute to each found "editor/extension" node.
            foreach (XmlNode editorExtRelNode in editorNodeList)
            {
                XmlElement editorExtRelElement = (XmlElement)editorExtRelNode;
                editorExtRelElement.SetAttribute(AttrOptions, arguments);
            }
            return true;
        }

        private XmlNodeList FindRelTypeExtensionRelations(XmlDocument xmlDoc,
                                                          string protocolType,
                                                          string extension,
                                                          string relTypeExtension,
                                                          string relTypeProtocolType)
        {
            string query = string.Format("/{0}/{1}/{2}[@{3}='{4}' and @{5}='{6}']/{7}[@{8}='{9}' and @{10}='{11}']",
                TagNodeFilesManager,
                TagNodeRelations,
                TagNodeType,
                AttrExtension,
                extension,
                AttrProtocolType,
                protocolType,
                TagNodeRelatedType,
                AttrExtension,
                relTypeExtension,
                AttrProtocolType,
                relTypeProtocolType
                );
            return xmlDoc.DocumentElement.SelectNodes(query);
        }

        /// <summary>
        /// Selects relatedEditor children whose name attribute equals the given name, under
        /// relation type nodes with the given extension and protocol type attributes.
        /// </summary>
        private XmlNodeList FindEditorExtensionRelations(XmlDocument xmlDoc,
                                                        string protocolType,
                                                        string extension,
                                                        string relatedEditorName)
        {
            string query = string.Format("/{0}/{1}/{2}[@{3}='{4}' and @{5}='{6}']/{7}[@{8}='{9}']",
                TagNodeFilesManager,
                TagNodeRelations,
                TagNodeType,
                AttrExtension,
                extension,
                AttrProtocolType,
                protocolType,
                TagNodeRelatedEditor,
                AttrName,
                relatedEditorName
                );
            return xmlDoc.DocumentElement.SelectNodes(query);
        }

        /// <summary>
        /// 'relatedEditorName' has to exactly match with name in XML.
        /// </summary>
        private bool IsEditorExtensionRelationDefined(XmlDocument xmlDoc,
                                                     string protocolType,
                                                     string extension,
                                                     string relatedEditorName)
        {
            // Any non-zero count counts as defined, so duplicate entries are not reported or
            // cleaned up here.
            return (FindEditorExtensionRelations(xmlDoc, protocolType, extension, relatedEditorName).Count != 0);
        }

        private bool IsRelTypeExtensionRelationDefined(XmlDocument xmlDoc,
                                                       string protocolType,
                                                       string extension,
                                                       string relTypeExtension,
                                                       string relTypeProtocolType)
        {
            return (FindRelTypeExtensionRelations(xmlDoc, protocolType, extension, relTypeExtension, relTypeProtocolType).Count != 0);
        }

        /// <summary>
        /// Existing relation will not be overwritten.
        /// </summary>
        private bool UpdateEditorExtensionRelation(XmlDocument xmlDoc,
                                                   string protocolType,
                                                   string extension,
                                                   string referenceExtension,
                                                   string defaultEditor,
                                                   string options)
        {
            // Any relatedEditor at all for this extension and protocol type, whatever its name,
            // makes the method skip and report success.
            if (FindRelatedEditorNodes(xmlDoc, protocolType, extension).Count > 0)
            {
                ProgramLog.Log(string.Format("Related editor for extension: '{0}', protocol: '{1}' already defined. Update skipped.", extension, protocolType));
                return true;
            }
            ProgramLog.Log(string.Format("Editor/extension relation not defined for: '{0}', protocol: '{1}'.", extension, protocolType));

            string relatedEditorName = string.Empty;
            // Only the first relatedEditor of the reference extension is considered, and an empty
            // or missing name attribute falls back to the default editor.
            XmlNodeList editorNodeList = FindRelatedEditorNodes(xmlDoc, protocolType, referenceExtension);
            if (editorNodeList.Count == 0)
            {
                ProgramLog.Warn(string.Format("No related editor assigned to reference extension: '{0}', protocol: '{1}'. Default editor will be used: '{2}'.", referenceExtension, protocolType, defaultEditor));
                relatedEditorName = defaultEditor;
            }
            else
            {
                XmlElement relatedEditorElement = (XmlElement)editorNodeList[0];
                if (string.IsNullOrEmpty(relatedEditorElement.GetAttribute(AttrName)))
                {
                    ProgramLog.Warn(string.Format("Related editor assigned to reference extension: '{0}', protocol: '{1}' has been found yet it has no name assigned. Default editor will be used: '{2}'.", referenceExtension, protocolType, defaultEditor));
                    relatedEditorName = defaultEditor;
                }
                else
                {
                    relatedEditorName = relatedEditorElement.GetAttribute(AttrName);
                    ProgramLog.Log(string.Format("Related editor assigned to reference extension: '{0}', protocol: '{1}' name will be used: '{2}'.", referenceExtension, protocolType, relatedEditorName));
                }
            }

            // Extension and reference extension share one protocol type, because protocolType is
            // passed for both lookups.
            return AddEditorExtensionRelation(xmlDoc, protocolType, extension, relatedEditorName, options);
        }

        /// <summary>
        /// Appends a relatedType to the first relation type node matching the extension and
        /// protocol type. Unlike AddEditorExtensionRelation it never creates that type node, and
        /// returns false when it is absent.
        /// </summary>
        private bool AddRelTypeExtensionRelation(XmlDocument xmlDoc, string protocolType, string extension, string relTypeExtension, string relTypeProtocolType, string relTypeDefault)
        {
            XmlNodeList eltTypeNodeList = FindRelationTypeNodes(xmlDoc, protocolType, extension);
            if (eltTypeNodeList.Count == 0)
            {
                return false;
            }

            //add 'relatedType' node.
            XmlElement newRelTypeExtNode = ConstructRelatedTypeNode(xmlDoc, relTypeExtension, relTypeProtocolType, relTypeDefault);
            XmlElement eltTypeElement = (XmlElement)eltTypeNodeList[0];
            eltTypeElement.AppendChild(newRelTypeExtNode);
            // The message refers to the relation type node that was found; only the relatedType
            // child is new.
            ProgramLog.Log(string.Format("relatedType/extension relation '{0}' node for extension '{1}' and protocol '{2}' already exists. Related type '{3}' added.",
                                         TagNodeType, extension, protocolType, relTypeExtension));

            return true;
        }

        /// <summary>
        /// Adds a relatedEditor for the extension and protocol type. When no relation type node
        /// exists, it builds one with the editor inside and appends it to the first
        /// /filesManager/relations, failing only if that node is missing. Otherwise it inserts the
        /// editor as the first child of the first matching type node.
        /// </summary>
        private bool AddEditorExtensionRelation(XmlDocument xmlDoc, string protocolType, string extension, string relatedEditorName, string options)
        {
            XmlNodeList eltTypeNodeList = FindRelationTypeNodes(xmlDoc, protocolType, extension);

            if (eltTypeNodeList.Count == 0)
            {
                //add 'relation type'.
                // -> Error return code only if node cannot be created: missing TagNodeRelations.

                string query = string.Format("/{0}/{1}", TagNodeFilesManager, TagNodeRelations);
                XmlNodeList relNodeList = xmlDoc.DocumentElement.SelectNodes(query);
                if (relNodeList.Count == 0)
                {
                    ProgramLog.Error(string.Format("Node '/{0}/{1}' has not been found. Type update aborted...", TagNodeFilesManager, TagNodeRelations));
                    return false;
                }
                XmlElement newEltTypeNode = ConstructRelationTypeNode(xmlDoc, extension, protocolType, relatedEditorName, options);
                relNodeList[0].AppendChild(newEltTypeNode);
                ProgramLog.Log(string.Format("Editor/extension relation '{0}' node for extension '{1}' and protocol '{2}' have been created. Related editor name: '{3}'.",
                                             TagNodeType, extension, protocolType, relatedEditorName));
            }
            else
            {
                XmlElement newRelatedEditorNode = ConstructRelatedEditorNode(xmlDoc, relatedEditorName, options);
                XmlElement eltTypeElement = (XmlElement)eltTypeNodeList[0];

                if (eltTypeElement.HasChildNodes)
                {
                    // Placed before any existing child, so the new editor comes ahead of
                    // previously listed related editors and relatedType entries.
                    eltTypeElement.InsertBefore(newRelatedEditorNode, eltTypeElement.FirstChild);
                }
                else
                {
                    eltTypeElement.AppendChild(newRelatedEditorNode);
                }

                ProgramLog.Log(string.Format("Editor/extension relation '{0}' node for extension '{1}' and protocol '{2}' already exists. Related editor '{3}' added as first.",
                                             TagNodeType, extension, protocolType, relatedEditorName));
            }

            return true;
        }

        /// <summary>
        /// Builds a relation type element carrying extension and protocolType attributes, with one
        /// relatedEditor child; the caller attaches it.
        /// </summary>
        private XmlElement ConstructRelationTypeNode(XmlDocument xmlDoc,
                        string extension,
                        string protocolType,
                        string relatedEditorName,
                        string options
            )
        {
            XmlElement newElementsTypeNode = xmlDoc.CreateElement(TagNodeType);

            XmlAttribute attribute1 = xmlDoc.CreateAttribute(AttrExtension);
            attribute1.InnerText = extension;
            newElementsTypeNode.Attributes.Append(attribute1);

            XmlAttribute attribute2 = xmlDoc.CreateAttribute(AttrProtocolType);
            attribute2.InnerText = protocolType;
            newElementsTypeNode.Attributes.Append(attribute2);

            newElementsTypeNode.AppendChild(ConstructRelatedEditorNode(xmlDoc, relatedEditorName, options));

            return newElementsTypeNode;
        }

        /// <summary>
        /// Builds a detached relatedType element with extension, protocolType and isDefault
        /// attributes set from the arguments.
        /// </summary>
        private XmlElement ConstructRelatedTypeNode(XmlDocument xmlDoc,
                        string relTypeExtension,
                        string relTypeProtocolType,
                        string relTypeDefault)
        {
            XmlElement newRelatedTypeExtensionNode = xmlDoc.CreateElement(TagNodeRelatedType);
            newRelatedTypeExtensionNode.SetAttribute(AttrExtension, relTypeExtension);
            newRelatedTypeExtensionNode.SetAttribute(AttrProtocolType, relTypeProtocolType);
            newRelatedTypeExtensionNode.SetAttribute(AttrIsDefault, relTypeDefault);
            return newRelatedTypeExtensionNode;
        }

        /// <summary>
        /// Builds a detached relatedEditor element with name and options attributes; an empty
        /// options string still writes an empty attribute.
        /// </summary>
        private XmlElement ConstructRelatedEditorNode(XmlDocument xmlDoc,
                                                        string relatedEditorName,
                                                        string options)
        {
            XmlElement newRelatedEditorNode = xmlDoc.CreateElement(TagNodeRelatedEditor);

            XmlAttribute attributeName = xmlDoc.CreateAttribute(AttrName);
            attributeName.InnerText = relatedEditorName;
            newRelatedEditorNode.Attributes.Append(attributeName);

            XmlAttribute attributeOptions = xmlDoc.CreateAttribute(AttrOptions);
            attributeOptions.InnerText = options;
            newRelatedEditorNode.Attributes.Append(attributeOptions);

            return newRelatedEditorNode;
        }

        /// <summary>
        /// Selects type nodes under relations by their extension and protocolType attributes; these
        /// are not the type definitions under types.
        /// </summary>
        private XmlNodeList FindRelationTypeNodes(XmlDocument xmlDoc, string protocolType, string extension)
        {
            string query = string.Format("/{0}/{1}/{2}[@{3}='{4}' and @{5}='{6}']",
                                         TagNodeFilesManager,
                                         TagNodeRelations,
                                         TagNodeType,
                                         AttrExtension,
                                         extension,
                                         AttrProtocolType,
                                         protocolType);
            return xmlDoc.DocumentElement.SelectNodes(query);
        }

        /// <summary>
        /// Selects every relatedEditor child of the matching relation type nodes, whatever their
        /// name.
        /// </summary>
        private XmlNodeList FindRelatedEditorNodes(XmlDocument xmlDoc, string protocolType, string extension)
        {
            string query = string.Format("/{0}/{1}/{2}[@{3}='{4}' and @{5}='{6}']/{7}",
                                         TagNodeFilesManager,
                                         TagNodeRelations,
                                         TagNodeType,
                                         AttrExtension,
                                         extension,
                                         AttrProtocolType,
                                         protocolType,
                                         TagNodeRelatedEditor);
            return xmlDoc.DocumentElement.SelectNodes(query);
        }

        /// <summary>
        /// Keeps an existing name child unchanged; only the overload taking forceName can overwrite
        /// it.
        /// </summary>
        private bool UpdateType(XmlDocument xmlDoc, string name, string extension, string protocolType)
        {
            return UpdateType(xmlDoc, name, extension, protocolType, false);
        }

        /// <summary>
        /// Finds the type definition under /filesManager/types whose extension and protocolType
        /// child elements hold the given text. The parent::type steps climb back up so that both
        /// children are tested on the same type element. It returns false only when a type has to
        /// be created and /filesManager/types is missing.
        /// </summary>
        private bool UpdateType(XmlDocument xmlDoc, string name, string extension, string protocolType, bool forceName)
        {
            //look for the proper type definition node by its extension and protocol type
            string queryTypeDefinition = string.Format("/{0}/{1}/{2}/{3}[.='{4}']/parent::{2}/{5}[.='{6}']/parent::{2}",
                                                       TagNodeFilesManager, TagNodeTypes, TagNodeType,
                                                       AttrExtension, extension,
                                                       AttrProtocolType, protocolType);
            ProgramLog.Log(string.Format("Looking for '{0}' node by extension: '{1}' and protocolType: '{2}'.", TagNodeType, extension, protocolType));
            XmlNodeList nodeList = xmlDoc.DocumentElement.SelectNodes(queryTypeDefinition);

            if (nodeList.Count > 0)
            {
                ProgramLog.Log(string.Format("Node '{0}' has been found.", TagNodeType));
                // Only the first match is edited; any further duplicates with the same extension
                // and protocol type stay untouched.
                XmlElement typeElement = (XmlElement)nodeList[0];
                var nameElement = (XmlElement)typeElement.SelectSingleNode(AttrName);

                if (nameElement != null)
                {
                    if (!forceName)
                    {
                        ProgramLog.Log(string.Format("Subnode '{0}' exists with value: '{1}'. Leaving as it is.", AttrName, nameElement.InnerText));
                    }
                    else
                    {
                        ProgramLog.Log(string.Format("Subnode '{0}' value '{1}' updated to '{2}'.", AttrName, nameElement.InnerText, name));
                        nameElement.InnerText = name;
                    }
                }
                else
                {
                    ProgramLog.Warn(string.Format("Subnode '{0}' has not been found.", AttrName));
                    XmlNode newNameNode = xmlDoc.CreateElement(AttrName);
                    newNameNode.InnerText = name;
                    // A missing name child is inserted as the first child of the type, ahead of
                    // extension and protocolType.
                    typeElement.InsertBefore(newNameNode, typeElement.FirstChild);
                    ProgramLog.Log(string.Format("New subnode '{0}' has been inserted with value: '{1}'.", AttrName, name));
                }
                return true;
            }
            else
            {
                //if the type definition does not exist, create it and add to the list of the file types
                //create node
                ProgramLog.Log(string.Format("Node '{0}' has not been found.", TagNodeType));
                string queryTypesDir = string.Format("/{0}/{1}", TagNodeFilesManager, TagNodeTypes);
                XmlNodeList typesDirNodeList = xmlDoc.DocumentElement.SelectNodes(queryTypesDir);

                if (typesDirNodeList.Count == 0)
                {
                    ProgramLog.Error(string.Format("Node '/{0}/{1}' has not been found. Type update aborted...", TagNodeFilesManager, TagNodeTypes));
                    return false;
                }

                XmlNode newTypeNode = xmlDoc.CreateElement(TagNodeType);
                // Appended to the first types container found, and filled with its children
                // afterwards.
                typesDirNodeList[0].AppendChild(newTypeNode);
                var newNameNode = xmlDoc.CreateElement(AttrName);
                newNameNode.InnerText = name;
                newTypeNode.AppendChild(newNameNode);

                var newExtensionNode = xmlDoc.CreateElement(AttrExtension);
                newExtensionNode.InnerText = extension;
                newTypeNode.AppendChild(newExtensionNode);

                var newprotocolTypeNode = xmlDoc.CreateElement(AttrProtocolType);
                newprotocolTypeNode.InnerText = protocolType;
                newTypeNode.AppendChild(newprotocolTypeNode);
                ProgramLog.Log(string.Format("New '{0}' node has been inserted. Name: '{1}', extension: '{2}', protocolType: '{3}'.", TagNodeType, name, extension, protocolType));
                return true;
            }
        }

        /// <summary>
        /// Matches one editor node against each configured editor by ID and changes it only when
        /// its stored path still equals the default path of the old work mode, compared
        /// case-insensitively. Example: stored "C:\Old\ed.exe", old default "c:\old\ed.exe", new
        /// default "C:\New\ed.exe" gives an update to the new path. A stored "D:\Mine\ed.exe" is
        /// treated as user-chosen and left alone, arguments included.
        /// </summary>
        private void ProcessEditor(XmlDocument xmlDoc, XmlNode editorNode)
        {
            //foreach editor
            foreach (var editorConf in conf.EditorsList)
            {
                //check if the path (id=old one) is different
                string oldPath = editorConf.ConstructEditorPathInActualInstallationFolder(conf, conf.WorkModeFrom);
                string newPath = editorConf.ConstructEditorPathInActualInstallationFolder(conf, conf.WorkModeTo);

                //look for the node which contains this path
                string sId = editorNode.Attributes[AttrID] == null ? null : editorNode.Attributes[AttrID].Value;
                if (string.IsNullOrEmpty(sId))
                {
                    ProgramLog.Warn(string.Format("Node does not have {0} attribute.", AttrID));
                    // Missing ID stops the whole loop for this node, so it is neither updated nor
                    // removed.
                    break;
                }

                //if found, it is changed to the new one;  //this is checked by ID value
                string sName = null;
                if (sId.Equals(editorConf.EditorId, StringComparison.InvariantCultureIgnoreCase))
                {
                    //### ID is found and ...
                    var nameNode = (XmlElement)editorNode.SelectSingleNode(AttrName);
                    if (nameNode == null)
                    {
                        ProgramLog.Warn(string.Format("Node does not have {0} child.", AttrName));
                    }
                    else
                    {
                        // The name is read only so that RemoveRelatedEditor can find relation
                        // entries; when it is missing, removal of relations is skipped but the
                        // node itself is still removed.
                        sName = nameNode.InnerText;
                    }

                    var pathNode = (XmlElement)editorNode.SelectSingleNode(TagPath);
                    if (pathNode == null)
                    {
                        ProgramLog.Error(string.Format("Node does not have {0} child.", TagPath));
                        // Stops all processing of this node when the path child is missing.
                        break; //without error it would not be possible not to have path
                    }
                    string sPath = pathNode.InnerText;


                    if (oldPath.Equals(sPath, StringComparison.InvariantCultureIgnoreCase))
                    {
                        // if editor has been removed, remove editor xml node, no further update is needed
                        if (editorConf.RemovedFromLANRATEC)
                        {
                            // Relation entries naming this editor are deleted before the editor
                            // node, so relations no longer refer to it.
                            RemoveRelatedEditor(xmlDoc, sName);
                            editorNode.ParentNode.RemoveChild(editorNode);
                            ProgramLog.Log(string.Format("Node with id '{0}' removed. Given editor has been removed from FennoZa S1 Studio.", sId));
                            break; //id is unique, so no need to continue loop
                        }

                        // if editor has not been removed, path and options are upgraded
                        if (string.Equals(sPath, newPath))
                        {
                            ProgramLog.Log(string.Format("Skipping path upgrade for editor '{0}'. Editor path is already default: '{1}'.", sId, sPath));
                        }
                        else
                        {
                            pathNode.InnerText = newPath;
                            ProgramLog.Log(string.Format("Node with id '{0}' upgraded. Path changed from '{1}' to '{2}'.", sId, sPath, newPath));
                        }

                        // Arguments are refreshed whether or not the path changed, but only on
                        // this branch where the stored path matched the old default.
                        UpgradeEditorArguments(editorNode, editorConf); //arguments update if needed
                        break; //id is unique, so no need to continue loop
                    }
                    else
                    {
                        ProgramLog.Log(string.Format("Path of node with id '{0}' has been modified by the user. Leaving unchanged: '{1}'.", sId, sPath));
                        break; //id is unique, so no need to continue loop
                    }
                }
            } //editors loop
        }

        /// <summary>
        /// Returns every editor element under /filesManager/editors, in document order.
        /// </summary>
        private XmlNodeList FindEditorNodes(XmlDocument xmlDoc)
        {
            string query = string.Format("/{0}/{1}/{2}", TagNodeFilesManager, TagNodeEditors, TagNodeEditor);
            return xmlDoc.DocumentElement.SelectNodes(query);
        }

        /// <summary>
        /// Returns the name text of the first editor whose ID matches ignoring case and that has a
        /// name child. A matching editor without name is passed over and the search goes on; null
        /// is returned when nothing fits or the list is null.
        /// </summary>
        private string FindEditorNameById(XmlNodeList editorNodes, string editorId)
        {
            if (editorNodes == null)
            {
                return null;
            }
            string editorName = null;

            foreach (XmlNode editorNode in editorNodes)
            {
                if ((editorNode.Attributes[AttrID] != null) && editorId.Equals(editorNode.Attributes[AttrID].Value, StringComparison.InvariantCultureIgnoreCase))
                {
                    XmlNode node = ((XmlElement)editorNode).SelectSingleNode(AttrName);
                    if (node != null)
                    {
                        editorName = node.InnerText;
                        break;
                    }
                }
            }
            return editorName;
        }

        /// <summary>
        /// The local variable named conf hides the field, so the field is reached through
        /// this.conf. The comparison is an exact, case-sensitive string equality, unlike the
        /// case-insensitive ID matching used against the document.
        /// </summary>
        private ConfigurationEditor FindConfEditorById(string editorId)
        {
            ConfigurationEditor conf = null;
            foreach (ConfigurationEditor confEd in this.conf.EditorsList)
            {
                if (confEd.EditorId == editorId)
                {
                    conf = confEd;
                    break;
                }
            }
            return conf;
        }
        
        /// <summary>
        /// Only the four listed editor IDs get their arguments rewritten; for others, any existing
        /// arguments element is left as it is.
        /// </summary>
        private void UpgradeEditorArguments(XmlNode editorNode, ConfigurationEditor currEdConf)
        {
            if (EditorIdMeasurementsViewerModbus.Equals(currEdConf.EditorId, StringComparison.InvariantCultureIgnoreCase) ||
                EditorIdPSLEditor_Px30.Equals(currEdConf.EditorId, StringComparison.InvariantCultureIgnoreCase) ||
                EditorIdIEC61850IEDConfigurator.Equals(currEdConf.EditorId, StringComparison.InvariantCultureIgnoreCase) ||
                EditorIdIEC61850Ed2IEDConfigurator.Equals(currEdConf.EditorId, StringComparison.InvariantCultureIgnoreCase))
            {
                //-> append argument section if missing & assign requested value
                var argumentNode = (XmlElement)editorNode.SelectSingleNode(TagArguments);
                if (argumentNode == null)
                {
                    //append section
                    XmlNode newNameNode = editorNode.OwnerDocument.CreateElement(TagArguments);
                    // A missing arguments element is created and appended as the last child of the
                    // editor.
                    newNameNode.InnerText = currEdConf.Arguments;
                    editorNode.AppendChild(newNameNode);
                }
                else
                {
                    //assign requested argument
                    argumentNode.InnerText = currEdConf.Arguments;
                }
            }
        } //UpgradeEditorArguments()


        /// <summary>
        /// Deletes every relatedEditor whose name attribute exactly equals the given name, across
        /// all relation type nodes. Parent type nodes are kept even when they end up empty. An
        /// empty or null name deletes nothing and returns false; otherwise it returns true even
        /// when nothing matched.
        /// </summary>
        private bool RemoveRelatedEditor(XmlDocument xmlDoc, string editorName)
        {
            if (string.IsNullOrEmpty(editorName))
            {
                return false;
            }
            string query = string.Format("/{0}/{1}/{2}/{3}[@{4}='{5}']",
                                TagNodeFilesManager,
                                TagNodeRelations,
                                TagNodeType,
                                TagNodeRelatedEditor,
                                AttrName,
                                editorName);
            XmlNodeList nl = xmlDoc.DocumentElement.SelectNodes(query);
            foreach (XmlElement nodeElement in nl)
            {
                nodeElement.ParentNode.RemoveChild(nodeElement);
            }
            return true;
        }

    } //ExternalEditorsUpdater
}
