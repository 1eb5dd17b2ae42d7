/*
 * Loads curve templates from XML files. ReadTemplatesFromTemplateDirectory picks the first
 * existing folder among three candidates: a registry setting, a Templates folder beside the common
 * application data folder, and a Templates folder next to the executable. It deserializes each
 * .xml file there into XML_CurveTemplates and turns each template entry into a Template appended
 * to Templates. The state becomes eTemplatesLoaded only after every file succeeds; later calls
 * then return a warning without rereading. GetTemplateByName and GetTemplateByVersion search the
 * loaded list by localized name or by id.
 */
#region Namespaces
using System;
using System.IO;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Collections.Generic;

using Studio.Classes;
using Studio.Tools.CCT.Data.Templates;

using Microsoft.Win32;

using UserCurveTool.Languages;
#endregion

namespace Studio.Tools.CCT.Data
{
    public class TemplateAdapter_MultiLang
    {
        /// <summary>
        /// Errors are negative (-99 to -95) and warnings positive (101), with Ok at 0, so a caller
        /// can test the sign.
        /// </summary>
        public enum eErrors
        {
            Ok = 0,

            Errors = -100,
            errXmlToCollectionFailed = Errors + 1,
            errReadingFromXmlFailed = Errors + 2,
            errNoAnyTemplateIsDefined = Errors + 3,
            errDirectoryNotExists = Errors + 4,
            errGeneral = Errors + 5,

            Warnings = 100,
            wrnAlreadyInitialized = Warnings + 1,
        }

        public static string sTemplateFolder = "Templates";
        public static string sTemplateFileExtention = ".xml";

        public enum eTemplateType { eReset, eOperate, eNone }
        public enum eLoadState { eNotLoaded, eTemplatesLoaded }

        public string ErrorMessage { get; protected set; }

        private eLoadState mLoadState;
        private List<Template> mTemplates;
        public List<Template> Templates { get { return mTemplates; } }

        public TemplateAdapter_MultiLang()
        {
            mTemplates = new List<Template>();
            mLoadState = eLoadState.eNotLoaded;
        }


        /// <summary>
        /// Stops at the first failing file. Templates from earlier files stay in the list, and the
        /// list is not cleared, so a later call after a failure appends those files' templates
        /// again.
        /// </summary>
        public eErrors ReadTemplatesFromTemplateDirectory()
        {
            if (mLoadState == eLoadState.eTemplatesLoaded)
            {
                return eErrors.wrnAlreadyInitialized;
            }
            string[] validFiles = null;
            string templateDirPath = String.Empty;
            templateDirPath = GetTemplateDir();
            if (String.IsNullOrEmpty(templateDirPath))
            {
                ErrorMessage = LanguageResources.GetString("TemplatesDirectoryDoesNotExist");
                return eErrors.errDirectoryNotExists;
            }
            string filter = "*" + sTemplateFileExtention;
            // Searches only the chosen folder itself, not its subfolders.
            validFiles = Directory.GetFiles(templateDirPath, filter, SearchOption.TopDirectoryOnly);
            if ((validFiles == null) || (validFiles.Length == 0))
            {
                ErrorMessage = String.Format(LanguageResources.GetString("ThereAreNoTemplatesIn"), templateDirPath);
                return eErrors.errNoAnyTemplateIsDefined;
            }
            try
            {
                foreach (string templateFilePath in validFiles)
                {
                    // With a three-letter extension in the pattern, Directory.GetFiles can also
                    // return longer extensions such as ".xmlx". This exact, case-sensitive
                    // comparison drops those, and it also skips files ending in ".XML".
                    if (sTemplateFileExtention == Path.GetExtension(templateFilePath))
                    {
                        XML_CurveTemplates xmlCurveTemplateSection = null;
                        xmlCurveTemplateSection = ReadTemplateFromXmlFile(templateFilePath);
                        // A null result stands for any open or deserialize failure inside
                        // ReadTemplateFromXmlFile.
                        if (xmlCurveTemplateSection == null)
                        {
                            ErrorMessage = String.Format("{0}: {1} [{2}].",
                                               LanguageResources.GetString("InternalError"),
                                               LanguageResources.GetString("ProblemDuringReadingXmlTemplateFile"), 
                                               Path.GetFileName(templateFilePath));
                            return eErrors.errReadingFromXmlFailed;
                        }
                        int addTemplateErrorCode = 0;
                        try
                        {
                            addTemplateErrorCode = AddXmlStructureToTemplatesCollection(xmlCurveTemplateSection);
                        }
                        catch (Exception)
                        {
                            addTemplateErrorCode = -1;
                        }
                        // This path returns without setting ErrorMessage, so it keeps whatever an
                        // earlier call stored there.
                        if (addTemplateErrorCode < 0)
                        {
                            return eErrors.errXmlToCollectionFailed;
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                ErrorMessage = String.Format("{0}: {1}.\n{2}", 
                                   LanguageResources.GetString("InternalError"),
                                   LanguageResources.GetString("ProblemDuringReadingXmlTemplateFile"),
                                   ex.Message);
                return eErrors.errGeneral;
            }
            // Reached only when every file was read and converted, so a failed load is retried on
            // the next call.
            mLoadState = eLoadState.eTemplatesLoaded;
            return eErrors.Ok;
        }

        /// <summary>
        /// Candidates are tried in a fixed order and the first existing one wins. A null or empty
        /// candidate fails Directory.Exists, so the next one is tried. Returns String.Empty when no
        /// candidate exists.
        /// </summary>
        private string GetTemplateDir()
        {
            try
            {
                // try from registry
                string result = GetTemplateDir_FromRegistry();
                if (Directory.Exists(result)) { return result; }

                //try from existing application folder
                result = GetTemplateDir_FromAppData();
                if (Directory.Exists(result)) { return result; }

                //try from local application dir (development environment...)
                result = GetTemplateDir_FromLocal();
                if (Directory.Exists(result)) { return result; }
            }
            catch (Exception) { }

            return String.Empty;
        }

        private string GetTemplateDir_FromRegistry()
        {
            try
            {
                // Reads the InstallDir value under
                // HKEY_LOCAL_MACHINE\SOFTWARE\<company>\<tool>\Templates. Registry.GetValue
                // returns null when the key is absent, and the empty default when only the value
                // is absent.
                return (string)Registry.GetValue(
                  String.Format(@"{0}\SOFTWARE\{1}\{2}\{3}",
                  Registry.LocalMachine.Name,
                  ApplicationInfo.AssemblyCompany,
                  "User Programmable Curve Tool",
                  sTemplateFolder),                  
                  "InstallDir", 
                  string.Empty);
            }
            catch (Exception)
            {
                return String.Empty;
            }
        }

        private string GetTemplateDir_FromAppData()
        {
            string legacyDir;
            try
            {
                //create legacy folder name
                int appDataIdx = Application.CommonAppDataPath.LastIndexOf(Path.DirectorySeparatorChar);
                legacyDir = Path.Combine(Application.CommonAppDataPath.Substring(0, appDataIdx), sTemplateFolder);
            }
            catch (Exception)
            {
                legacyDir = String.Empty;
            }
            return legacyDir;
        }

        private string GetTemplateDir_FromLocal()
        {
            try
            {
                return Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), sTemplateFolder);
            }
            catch (Exception)
            {
                return String.Empty;
            }
        }

        /// <summary>
        /// Handles each Template entry in turn. Its Id is copied, and each lang name is joined with
        /// spaces into Names. The CurveDef with the same id is attached, or null if there is none.
        /// The help box named by hlp is joined with line breaks into HelpBoxes. A missing help box,
        /// a null names list or a repeated language id throws and yields -2, and templates from
        /// this file added before the failure stay in the list.
        /// </summary>
        private int AddXmlStructureToTemplatesCollection(XML_CurveTemplates xmlCurveTemplateSection)
        {
            if (this.Templates == null)
                return -1;
            try
            {
                foreach (XML_TemplateItem template in xmlCurveTemplateSection.TemplateNames)
                {
                    //create new template
                    Template t = new Template();

                    //get id
                    t.Id = template.Id;

                    //get curve names
                    foreach (XML_TranslationItem translation in template.NamesCollection)
                    {
                        AddElemToDictionary(t.Names, translation.Id, translation.TextsAsString(" "));
                    }

                    //get curve definitions
                    XML_CurveDefinitionItem crvDef = xmlCurveTemplateSection.CurveDefinitions.GetCurveDefinition(template.Id);
                    t.CurveDefinition = crvDef;

                    //get help box collection
                    foreach (XML_TranslationItem translation in xmlCurveTemplateSection.HelpInfoBoxes.GetHelpBox(template.HelpBoxId).Translations)
                    {
                        AddElemToDictionary(t.HelpBoxes, translation.Id, translation.TextsAsString(Environment.NewLine));
                    }

                    //store template
                    this.Templates.Add(t);
                }
            }
            catch (Exception)
            {
                return -2;
            }

            return 0;
        }

        private void AddElemToDictionary(Dictionary<string, string> dictionary, string key, string value)
        {
            if (dictionary == null)
                return;
            // Add is used instead of the indexer, so a duplicate language id throws rather than
            // overwriting.
            dictionary.Add(key, value);
        }

        private XML_CurveTemplates ReadTemplateFromXmlFile(string templateFilePath)
        {
            if (String.IsNullOrEmpty(templateFilePath))
                return null;

            XML_CurveTemplates templateSection = null;
            try
            {
                XmlSerializer xmlS = new XmlSerializer(typeof(XML_CurveTemplates));
                FileStream fs = new FileStream(templateFilePath, FileMode.Open, FileAccess.Read);
                // Any failure to open or parse the file collapses to null, and the cause is not
                // kept.
                templateSection = xmlS.Deserialize(fs) as XML_CurveTemplates;
                fs.Close();
            }
            catch (Exception)
            {
                templateSection = null;
            }

            return templateSection;
        }

        /// <summary>
        /// Compares against the localized Name, so the same model string can match under one active
        /// language and not another. The first match wins, and null is returned when nothing
        /// matches.
        /// </summary>
        internal Template GetTemplateByName(string model)
        {
            foreach (var template in this.Templates)
            {
                if (template.Name.Equals(model))
                    return template;
            }
            return null;
        }

        /// <summary>
        /// Matches the template Id exactly. An exception during the scan, such as from a template
        /// with a null Id, ends the search with null.
        /// </summary>
        internal Template GetTemplateByVersion(string version)
        {
            try
            {
                foreach (var template in this.Templates)
                {
                    if (template.Id.Equals(version))
                        return template;
                }
            }
            catch (Exception)
            {
            }
            return null;
        }
    }
}
