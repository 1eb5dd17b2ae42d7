/*
 * Builds a PXF archive from the paths an ISaGRAFSolution has recorded. It stages a tree under
 * <genFilesPath>\PXF\<SolutionName> holding the project .target, .isaxml and Summary.xml, a
 * configuration subfolder and a resource subfolder, then compresses that tree with the supplied
 * archiver into a file in genFilesPath. Missing source files are logged and skipped rather than
 * ending the build. When no POU has an annex file, the POU .isaxml and .annex files are generated
 * from an embedded template using the instance's MlgeKey. The staging folder is deleted after a
 * successful compress and in the exception handler.
 */
using VelraBex.Common.Common.Utils;
using VelraBex.Common;
using VelraBex.Infrastructure.Consts;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;

namespace DataModel.ISaGRAF.Models
{
    /// <summary>
    /// Create PXF configuration file on the basis of the ISaGRAFSolution structure.
    /// </summary>
    /// <remarks>
    /// Create PXF practical example.
    /// 
    /// PXF/
    /// ├── Demo.target
    /// ├── Demo.isaxml
    /// ├── Demo
    /// │  ├── Demo.isaxml
    /// │  └── DemoCFG1
    /// │      ├── DemoCFG1.isaxml
    /// │      ├── AdvancedLogic/
    /// │      │  ├── AdvancedLogic.isaxml
    /// │      │  ├── AdvancedLogic.mdb
    /// │      │  ├── AdvancedLogic_ARGDefs.seg
    /// │      │  ├── AdvancedLogic_Function_CodeMaps.xml
    /// │      │  ├── AdvancedLogic_Runs.seg
    /// │      │  └── libAdvancedLogic
    /// │      │      │  ├── libAdvancedLogic.a
    /// │      │      │  ├── libAdvancedLogic.c
    /// │      │      │  ├── libAdvancedLogic.h
    /// │      │      │  ├── libAdvancedLogic.seg
    /// │      │      │  └── libAdvancedLogic.txt
    /// ├── Summary.xml
    /// </remarks>
    public class PXFCreator
    {
        /// <summary>
        /// Tag whose first occurrence in each POU isaxml is moved into the generated annex.
        /// </summary>
        const string XML_PouUIProp = "PouUIProperties";
        /// <summary>
        /// Manifest resource names looked up in the assembly that defines ISaGRAFConsts; a missing
        /// resource raises FileNotFoundException.
        /// </summary>
        const string SummaryTemplateFile = "DataModel.ISaGRAF.Templates.Summary.xml";
        const string AnnexTemplateFile = "DataModel.ISaGRAF.Templates.Demo.annex";

        private readonly string genFilesPath;
        private readonly ISaGRAFSolution solution;

        /// <summary>
        /// Only stores its arguments; the solution's Config and Config.Resource are read when
        /// CreatePXF runs and must be set by then.
        /// </summary>
        public PXFCreator(string genFilesPath, ISaGRAFSolution solution)
        {
            this.genFilesPath = genFilesPath;
            this.solution = solution;
        }

        /// <summary>
        /// Returns true only after Compress succeeded and the staging folder was deleted. Any
        /// failure, including a false result from Compress, gives false.
        /// </summary>
        public bool CreatePXF(IArchiveIsagrafCreator archiveIsagrafCreator)
        {
            var pxfPath = string.Empty;

            try 
            {
                // 1. Create PXF folder
                if (!string.IsNullOrEmpty(genFilesPath) && Directory.Exists(genFilesPath))
                {
                    pxfPath = Path.Combine(genFilesPath, "PXF");
                    if (!Directory.Exists(pxfPath))
                    {
                        Directory.CreateDirectory(pxfPath);
                    }
                }

                // The solution folder is emptied by deleting and recreating it, so the File.Copy
                // calls below, which do not overwrite, cannot collide with files from an earlier
                // run.
                var baseFolderPath = Path.Combine(pxfPath, solution.SolutionName);
                if (Directory.Exists(baseFolderPath))
                {
                    Directory.Delete(baseFolderPath, true);
                }

                Directory.CreateDirectory(baseFolderPath);

                // 2. Copy main project files (.target, .isaxml and Summary.xml)
                if (!File.Exists(solution.PrjTarget) || !File.Exists(solution.PrjIsaxml))
                {
                    EPLogger.Current.Warn(LogPrefix.Dsp, "PXFCreator.CreatePXF Missing solution PrjTarget: [" + solution.PrjTarget + "], PrjIsaxml: [" + solution.PrjIsaxml + "]");
                }
                else
                {
                    File.Copy(solution.PrjTarget, Path.Combine(baseFolderPath, Path.GetFileName(solution.PrjTarget)));
                    File.Copy(solution.PrjIsaxml, Path.Combine(baseFolderPath, Path.GetFileName(solution.PrjIsaxml)));
                }

                // Without a summary path, Summary.xml is generated from the embedded template with
                // the solution name as its only format argument.
                if (string.IsNullOrEmpty(solution.PrjSummary))
                {
                    var summaryXmlDoc = GenerateSummary(solution.SolutionName);
                    summaryXmlDoc.Save(Path.Combine(baseFolderPath, "Summary.xml"));
                    EPLogger.Current.Info(LogPrefix.Dsp, "PXFCreator.CreatePXF Missing solution PrjSummary: [" + solution.PrjSummary + "]");
                }
                else
                {
                    File.Copy(solution.PrjSummary, Path.Combine(baseFolderPath, Path.GetFileName(solution.PrjSummary)));
                }

                // 3. Copy configuration project files (Demo.isaxml, AdvancedLogic.isaxml)
                var confFolderPath = Path.Combine(baseFolderPath, solution.Config.ConfigName);
                if (Directory.Exists(confFolderPath))
                {
                    Directory.Delete(confFolderPath, true);
                }

                Directory.CreateDirectory(confFolderPath);

                if (!File.Exists(solution.Config.Isaxaml))
                {
                    EPLogger.Current.Warn(LogPrefix.Dsp, "PXFCreator.CreatePXF Missing configuration isaxml: [" + solution.Config.Isaxaml + "]");
                }
                else
                {
                    File.Copy(solution.Config.Isaxaml, Path.Combine(confFolderPath, Path.GetFileName(solution.Config.Isaxaml)));
                }

                // 4. Copy resource project files (AdvancedLogic.isaxml, .annex, .mdb)
                var resourceFolderPath = Path.Combine(confFolderPath, solution.Config.Resource.ResourceName);
                if (Directory.Exists(resourceFolderPath))
                {
                    Directory.Delete(resourceFolderPath, true);
                }

                Directory.CreateDirectory(resourceFolderPath);

                if (!File.Exists(solution.Config.Resource.Isaxml))
                {
                    EPLogger.Current.Warn(LogPrefix.Dsp, "PXFCreator.CreatePXF Missing configuration resources isaxml: [" + solution.Config.Resource.Isaxml + "]");
                }
                else
                {
                    File.Copy(solution.Config.Resource.Isaxml, Path.Combine(resourceFolderPath, Path.GetFileName(solution.Config.Resource.Isaxml)));
                }

                if (solution.Config.Resource.PouFiles != null)
                {
                    // All returns true for an empty array, so a resource with no POUs takes this
                    // branch and generates nothing.
                    if (solution.Config.Resource.PouFiles.All(x => string.IsNullOrEmpty(x.AnnexFile)))
                    {
                        // It means that the solution has not symbols. Need to create isaxml and annex files manually
                        var pouFiles = GeneratePouFiles(solution.Config.Resource, solution.IsaGrafInstanceRef.MlgeKey);
                        foreach (var file in pouFiles)
                        {
                            // Item1 is the POU's own isaxml with its PouUIProperties removed and
                            // Item2 is the generated annex; both are named after the POU, e.g. a
                            // POU named Main gives Main.isaxml and Main.annex.
                            file.Value.Item1.Save(Path.Combine(resourceFolderPath, file.Key.Name + ".isaxml"));
                            file.Value.Item2.Save(Path.Combine(resourceFolderPath, file.Key.Name + ".annex"));
                        }
                    }
                    else 
                    {
                        foreach (var isagrafPou in solution.Config.Resource.PouFiles)
                        {
                            // A POU is copied only when both of its files exist; otherwise neither
                            // is copied and a warning is logged.
                            if (!File.Exists(isagrafPou.IsaxmlFile) || !File.Exists(isagrafPou.AnnexFile))
                            {
                                EPLogger.Current.Warn(LogPrefix.Dsp, "PXFCreator.CreatePXF Missing configuration POU resources isaxml: [" + isagrafPou.IsaxmlFile
                                                        + "] annexfile: [" + isagrafPou.AnnexFile + "]");
                            }
                            else 
                            {
                                File.Copy(isagrafPou.IsaxmlFile, Path.Combine(resourceFolderPath, Path.GetFileName(isagrafPou.IsaxmlFile)));
                                File.Copy(isagrafPou.AnnexFile, Path.Combine(resourceFolderPath, Path.GetFileName(isagrafPou.AnnexFile)));
                            }

                        }
                    }
                }

                // 5. Compress folder into ZIP (by IArchiveIsagrafCreator.Compress). PXF file is a specific zip file.
                var pxfFilePath = Path.Combine(genFilesPath, solution.Config.Resource.FormatOrderCodeName("IDSxxx03"));
                if (File.Exists(pxfFilePath))
                {
                    File.Delete(pxfFilePath);
                }

                if (archiveIsagrafCreator.Compress(baseFolderPath, pxfFilePath))
                {
                    // The staging folder is removed only after a successful compress, and only
                    // then is true returned.
                    Directory.Delete(pxfPath, true);
                    return true;
                }
            }
            catch (Exception ex)
            {
                EPLogger.Current.Warn(LogPrefix.Dsp, "PXFCreator.CreatePXF Could not create PXF file. Tmp folder " + pxfPath, ex);
                Directory.Delete(pxfPath, true);
            }
            return false;
        }

        /// <summary>
        /// Loads the embedded Summary template and passes its whole serialized XML through
        /// string.Format with projName as {0}, so any literal brace in the template must be
        /// doubled. A missing resource throws FileNotFoundException, which CreatePXF catches.
        /// </summary>
        private XmlDocument GenerateSummary(string projName)
        {
            var templateFile = SummaryTemplateFile;
            var stream = Assembly.GetAssembly(typeof(ISaGRAFConsts)).GetManifestResourceStream(templateFile);
            if (stream == null)
            {
                throw new FileNotFoundException("Cannot find mappings file.", templateFile);
            }

            var xmlTemplate = new XmlDocument();
            xmlTemplate.Load(stream);

            var template = xmlTemplate.InnerXml;
            xmlTemplate.InnerXml = string.Format(template, projName);

            return xmlTemplate;
        }

        /// <summary>
        /// Builds a pair of documents for each POU of the resource. The first is the POU isaxml
        /// loaded from disk with every PouUIProperties element stripped. The second is an annex
        /// built from the embedded template with the key as {0}, the POU name as {1} and the inner
        /// XML of the first PouUIProperties element as {2}. Each POU isaxml must hold at least one
        /// such element.
        /// </summary>
        private Dictionary<ISaGRAFPou, Tuple<XmlDocument, XmlDocument>> GeneratePouFiles(ISaGRAFResource resource, string generatedKey)
        {
            var dict = new Dictionary<ISaGRAFPou, Tuple<XmlDocument, XmlDocument>>();

            // Keep the InnerXml of the first PouUIProperties element of the POU and remove all PouUIProperties elements.

            // Based on the Information above create we have 2 files needed:
            // Create annex File based on the template injecting the kept properties from the POU
            // Use GeneratedKey from the Configuration as MLGE key on the template
            // We always need to create one file per POU

            for (int i = 0; i < resource.PouFiles.Length; i++)
            {
                var pou = resource.PouFiles[i];
                var doc = new XmlDocument();
                doc.Load(pou.IsaxmlFile);

                var elementList = doc.GetElementsByTagName(XML_PouUIProp);
                // Taken before removal; only the first element's content is kept even when several
                // exist.
                string textToMaintain = elementList[0].InnerXml;

                // remove PouUIProperties
                for (int j = elementList.Count - 1; j >= 0; j--)
                {
                    // The list returned by GetElementsByTagName is live and shrinks with each
                    // removal, which is why the loop runs from the last index down.
                    XmlNode element = elementList[j];
                    element.ParentNode.RemoveChild(element);
                }

                // get annex template
                var templateFile = AnnexTemplateFile;
                var stream = Assembly.GetAssembly(typeof(ISaGRAFConsts)).GetManifestResourceStream(templateFile);
                if (stream == null)
                {
                    throw new FileNotFoundException("Cannot find mappings file.", templateFile);
                }

                var annexTemplateDoc = new XmlDocument();
                annexTemplateDoc.Load(stream);

                // inject required properties
                var annexTemplate = annexTemplateDoc.InnerXml;
                // As with Summary, the whole template passes through string.Format, so literal
                // braces in it must be doubled. textToMaintain is inserted as raw XML, and the
                // result must parse when LoadXml runs below.
                var annexDoc = string.Format(annexTemplate, generatedKey, pou.Name, textToMaintain);

                XmlDocument annexDocOutput = new XmlDocument();
                annexDocOutput.LoadXml(annexDoc);

                // Keyed by the POU object, so the same POU instance appearing twice would make Add
                // throw.
                dict.Add(pou, new Tuple<XmlDocument, XmlDocument>(doc, annexDocOutput));
            }

            return dict;
        }

    }
}
