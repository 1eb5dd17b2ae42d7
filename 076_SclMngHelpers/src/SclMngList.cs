/*
 * Writes listings to the log for a list option of the form "kind_filter": either installed
 * plugins, obtained through the SclMng instance, or the SCL files found in a repository folder.
 * List parses the option and dispatches; ListPlugins and ListRepositories emit one log line per
 * item.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.IO;
using SclMng.Core;
using SclMng.Helpers;
using NLog;

namespace SclMng.Helpers
{
    public class SclMngList
    {
        private static Logger logger = LogManager.GetCurrentClassLogger();
        public static bool List(string resource, DirectoryInfo repository, SclMng sclmng)
        {
            bool ret = true;
            // Exactly one underscore is required: "plugins_tr" gives "plugins" and "tr", while
            // "scl_a_b" gives three parts and is rejected.
            String[] options = resource.Split(new char[] { '_' });
            if (options.Length == 2)
            {
                // A two-part value whose kind is neither "plugins" nor "scl" leaves ret true, so
                // nothing is listed and no error is logged.
                if (options[0] == "plugins")
                {
                    ret = ListPlugins(options[1], sclmng);
                }
                else if (options[0] == "scl")
                {
                    if (repository != null)
                    {
                        // ListRepositories returns nothing, so any filter after "scl_" counts as
                        // success.
                        ListRepositories(repository, options[1]);
                    }
                    else
                    {
                        // Listing SCL files needs a resolved repository folder; without one the
                        // option is reported as bad.
                        ret = false;
                    }
                }
            }
            else
            {
                ret = false;
            }
            if (ret == false)
            {
                logger.Error("Bad -l options: -l  {0}", resource);
            }
            return (ret);
        }
        /// <summary>
        /// A new SclRepository is built over the single folder on each call. Each entry is logged
        /// as name and full path, with the IED name inserted between them for SclIidInfo entries.
        /// </summary>
        public static void ListRepositories(DirectoryInfo sclRepository, string type)
        {
            SclRepository sclRepositories = SclRepository.Create();

            sclRepositories.Add(sclRepository);
            List<SclFileInfo> sclInfos = sclRepositories.GetSclInfoList(type);
            foreach (SclFileInfo sclElementInfo in sclInfos)
            {
                if (sclElementInfo  is SclIidInfo)
                {
                    SclIidInfo iidInfo = (SclIidInfo)sclElementInfo;
                    logger.Info("{0}:{1}:{2}", iidInfo.Name, iidInfo.IED_name, iidInfo.SclInfo.FullName);
                }
                else if (sclElementInfo is SclIcdInfo)
                {
                    SclIcdInfo icdInfo = (SclIcdInfo)sclElementInfo;
                    logger.Info("{0}:{1}", icdInfo.Name, icdInfo.SclInfo.FullName);
                }
                else
                {
                    logger.Info("{0}:{1}", sclElementInfo.Name, sclElementInfo.SclInfo.FullName);
                }
            }
        }
        /// <summary>
        /// Only "tr" and "sch" are recognised; any other type returns false, which makes List log
        /// the bad-option error. Each listing starts with a count line.
        /// </summary>
        public static bool ListPlugins(string type, SclMng sclmng)
        {
            bool ret = true;
            if (type == "tr")
            {
                List<SclTransformationUpdatePluginId> plugins = sclmng.GetTransformationPluginList();

                logger.Info("Transformation Plugins:{0}:",plugins.Count);
                foreach (SclTransformationUpdatePluginId oneId in plugins)
                {
                    logger.Info("{0};{1};{2}", oneId.FormatReference(), oneId.FormatFriendlyName(),oneId.Description);
                }
            }
            else if (type == "sch")
            {
                List<string> schemaList = sclmng.GetSchemaPluginList();
                logger.Info("Schema Plugins:{0}:", schemaList.Count);
                foreach (string schema in schemaList)
                {
                    logger.Info(schema);
                }
            }
            else
            {
                ret = false;
            }
            return (ret);
        }
    }
}
