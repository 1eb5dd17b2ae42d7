/*
 * Loads transformation/update plugins and schema plugins from DLL folders into one lazily created
 * shared instance, then resolves text configs into SclTransformation objects and runs or looks
 * them up. Transformation plugins are kept in a list, and schema plugins in a dictionary keyed by
 * each plugin's Version string. A config string is parsed into a name or reference, an optional
 * version and a parameter string, matched against the loaded list, and its parameters are checked
 * by the chosen plugin. LaunchTransformationUpdatePlugin is then called once per IED, with isFirst
 * and isLast marking where one pass starts and ends. LaunchSchemaPlugin validates a whole document
 * through the plugin registered for its schema version.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using SclMng.Plugin;
using SclMng.Core;

namespace SclMng
{    
    public class SclMng
    {

        private static NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Set by the first Instance call and never reset, so directory arguments passed to later
        /// calls have no effect.
        /// </summary>
        private static SclMng instance = null;
        private List<ITransformationUpdatePlugin> TrUpPlugins = null;       // null if none, even requested
        private Dictionary<string, ISchemaPlugin> SchemaPlugins = null;     // null if none, even requested
        
        private SclMng(List<ITransformationUpdatePlugin> trUpPlugins, Dictionary<string, ISchemaPlugin> schemaPlugins)
        {
            TrUpPlugins = trUpPlugins;
            SchemaPlugins = schemaPlugins;
        }

        /// <summary>
        /// The first call decides which folders are searched; every later call returns the same
        /// object whatever it is passed.
        /// </summary>
        public static SclMng Instance(string pluginsTrDirectoryName, string pluginsSchemaDirectoryName = null)
        {
            if (instance == null)
            {

                // When no schema folder is given, both patterns are searched in the transformation
                // folder: Instance("p") looks for SclTrU*.dll and SclSch*.dll in "p", while
                // Instance("a", "b") uses "a" and "b".
                var pluginDirectoryName = pluginsTrDirectoryName;
                if (pluginsSchemaDirectoryName != null) // Plug-in Schema provided
                {
                    pluginDirectoryName = pluginsSchemaDirectoryName;
                }

                List<ITransformationUpdatePlugin> TrUpPlugins;
                Dictionary<string, ISchemaPlugin> SchemaPlugins;

                TrUpPlugins = LoadTransformationUpdatePlugins(pluginsTrDirectoryName);
                SchemaPlugins = LoadSchemaPlugins(pluginDirectoryName);

                instance = new SclMng(TrUpPlugins, SchemaPlugins);
            }

            return instance;
        }

        /// <summary>
        /// Returns null when the folder is null or the loader returns null, and otherwise a list of
        /// every plugin the loader returned (possibly empty).
        /// </summary>
        private static List<ITransformationUpdatePlugin> LoadTransformationUpdatePlugins(string pluginTrDirectoryName)
        {
            List<ITransformationUpdatePlugin> TrUpPlugins = null;

            if (pluginTrDirectoryName != null)
            {
                TrUpPlugins = new List<ITransformationUpdatePlugin>();

                var plugins = SclGenericPluginLoader<ITransformationUpdatePlugin>.LoadPlugins(pluginTrDirectoryName, "SclTrU*.dll"); //Searches for SclTrU*.dll
                if (plugins != null)
                {
                    foreach (var plugin in plugins)
                    {
                        TrUpPlugins.Add(plugin);
                    }
                }
                else
                {
                    // Turns the loader's null into "no plugins", so the empty list created above
                    // is discarded.
                    TrUpPlugins = null;
                }
            }

            return TrUpPlugins;
        }
        /// <summary>
        /// Same null rules as LoadTransformationUpdatePlugins, but each plugin is stored under its
        /// Version string, which LaunchSchemaPlugin later matches against a document's schema
        /// version.
        /// </summary>
        private static Dictionary<string, ISchemaPlugin> LoadSchemaPlugins(string pluginsSchemaDirectoryName)
        {
            Dictionary<string, ISchemaPlugin> SchemaPlugins = null; 

            if (pluginsSchemaDirectoryName != null)
            {
                SchemaPlugins = new Dictionary<string, ISchemaPlugin>();

                var plugins = SclGenericPluginLoader<ISchemaPlugin>.LoadPlugins(pluginsSchemaDirectoryName, "SclSch*.dll"); //Searches for SclSch*.dll
                if (plugins != null)
                {
                    foreach (var plugin in plugins)
                    {
                        logger.Trace("Plugin:{0}", plugin.Version);
                        // Dictionary.Add throws on a key already present, so two schema DLLs
                        // reporting the same Version stop the loading.
                        SchemaPlugins.Add(plugin.Version, plugin);
                    }
                }
                else
                {
                    SchemaPlugins = null;
                }
            }

            return SchemaPlugins;
        }

        /// <summary>
        /// Matches by Equals against the plugin the transformation was created from, so only plugin
        /// objects held in TrUpPlugins can be found; the caller checks that the list is not null
        /// first.
        /// </summary>
        private ITransformationUpdatePlugin FindTransformationUpdatePlugin(SclTransformation transformation)
        {
            return TrUpPlugins.Find(plugin => transformation.GetTransformationPlugin().Equals(plugin));
        }
        /// <summary>
        /// For a pass over several IEDs, call with isFirst true on the first IED and isLast true on
        /// the last, or both true for a single IED. TransformationStart and TransformationEnd then
        /// run once around the per-IED updates. Returns false when no plugins are loaded or when
        /// the transformation's plugin is not among them.
        /// </summary>
        internal bool LaunchTransformationUpdatePlugin(IED ied, bool isFirst, bool isLast, SclTransformation transformation, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin, out bool changeDetected)
        {
            bool success = true;
            bool continueCalculate = true;
            changeDetected = false;

            if (TrUpPlugins == null)
            {
                success = false;
            }
            else
            {
                ITransformationUpdatePlugin TrUpPlugin = FindTransformationUpdatePlugin(transformation);
                if (TrUpPlugin == null)
                {
                    success = false;
                }
                else
                {
                    SclRoot sclRoot = ied.GetSCL().GetRoot();
                    // Edits made by the plugin are recorded under this transformation's reference
                    // until the name is reset at the end of the method.
                    sclRoot.SetSclChangeSetValue(transformation.GetPluginFormatReference());    // change the changeset before launching the Tr/Up
                    // Snapshot of the change-set counter, compared after the plugin has run to
                    // decide changeDetected. The plugin's own _changeDetected output does not feed
                    // the result.
                    int ChangeSetNo = sclRoot.GetSclChangeSetNo();

                    if (isFirst)
                    {
                        logger.Trace("{0}:{1}:{2}", updateOrigin.ToString(), "TransformationStart", transformation.FormatReference());
                        // A false start also clears continueCalculate, so this call skips both the
                        // update and TransformationEnd and returns false.
                        success = continueCalculate = TrUpPlugin.TransformationStart(sclRoot, SclTransformationDefinition.SCL_TRANSFORMATION_CAT.TRANSFORMATION_UPDATE, updateOrigin, transformation.GetTransformationParameterS());
                    }

                    // When the plugin declines this IED, success keeps its earlier value (true, or
                    // the start result), so a skipped IED still counts as success.
                    if (continueCalculate && TrUpPlugin.CanApplyTransformationUpdate(ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT.TRANSFORMATION_UPDATE))
                    {
                        bool _changeDetected = false;
                        logger.Trace("{0}:{1}:{2}", updateOrigin.ToString(), ied.SclAname, transformation.FormatReference());
                        success = TrUpPlugin.TransformationUpdate(ied, updateOrigin, out _changeDetected, transformation.GetTransformationParameterS());
                        if (!success)
                        {
                            logger.Error("{0}:{1}:{2}", updateOrigin.ToString(), ied.SclAname, transformation.GetPluginFormatReference());
                        }
                    }

                    // TransformationEnd runs only if the start did not fail and this IED's update
                    // did not fail, so a failed update on the last IED leaves the plugin without
                    // its end call.
                    if (continueCalculate)
                    {
                        if (success)
                        {
                            if (isLast)
                            {
                                success = TrUpPlugin.TransformationEnd();
                                logger.Trace("{0}:{1}:{2}", updateOrigin.ToString(), "TransformationEnd", transformation.FormatReference());
                            }
                        }
                    }

                    // For example, a counter of 5 before the plugin and 7 after sets
                    // changeDetected; an equal count leaves it false.
                    if (sclRoot.GetSclChangeSetNo() > ChangeSetNo)
                    {
                        changeDetected = true;
                    }

                    // Resets to the default change-set name rather than to the name in use before
                    // this call.
                    sclRoot.SetSclChangeSetValue(SclChangeSet.DefaultChangeSetName);            // restore the changeset after launching the Tr/Up
                }
            }

            return success;
        }

        /// <returns>True if control applied false otherwise</returns>
        internal bool LaunchSchemaPlugin(SclRoot sclRoot)
        {
            // False covers three cases alike: no schema plugins, no plugin for this schema
            // version, or failed validation. Only a failed validation logs the input file name.
            ISchemaPlugin plugin = null;
            bool success = false;

            if (SchemaPlugins != null)
            {
                success = SchemaPlugins.TryGetValue(sclRoot.GetSchemaVersion().StringValue(), out plugin);
                if (success)
                {
                    success = plugin.Validate(sclRoot.GetXDocument());
                    if (!success)
                    {
                        logger.Trace(sclRoot.GetInputFileName());
                    }
                }
            }

            return success;
        }

        /// <summary>
        /// Get the list of plug-in loaded 
        /// </summary>
        /// <returns>List of transformation with associated plug-in</returns>
        public List<SclTransformationUpdatePluginId> GetTransformationPluginList()
        {
            // Never returns null. With no plugins loaded the list is empty; otherwise it is sorted
            // with a culture-sensitive string comparison of FormatReference.
            List<SclTransformationUpdatePluginId> transformationPlugins = new List<SclTransformationUpdatePluginId>();

            if (TrUpPlugins != null)
            {
                // Init the list of SclTransformationUpdatePluginId with the TrUpPlugins
                foreach (ITransformationUpdatePlugin trupPlugin in TrUpPlugins)
                {
                    transformationPlugins.Add (trupPlugin.GetPluginId());
                }

                // Sort the list
                transformationPlugins.Sort((f1, f2) => f1.FormatReference().CompareTo(f2.FormatReference()));
            }
            return transformationPlugins;
        }
        /// <summary>
        /// Returns the loaded versions in dictionary enumeration order, unsorted, or an empty list
        /// when none are loaded.
        /// </summary>
        public List<string> GetSchemaPluginList()
        {
            List<string> schemas = new List<string>();

            if (SchemaPlugins != null)
            {
                foreach (var item in SchemaPlugins)
                {
                    schemas.Add(item.Value.Version);
                }
            }

            return schemas;
        }

        /// <summary>
        /// Returns null when the config cannot be parsed, when no loaded plugin matches, or when
        /// the plugin rejects the parameters.
        /// </summary>
        public SclTransformation CreateTransformation(string trConfig)
        {
            SclTransformation transformation = null;
            SclTransformationParameterS trParameterS = null;
            ITransformationUpdatePlugin trPlugin = GetTransformationPluginId(trConfig, out trParameterS);

            if (trPlugin != null)
            {
                transformation = SclTransformation.Create(trPlugin, trParameterS);
            }

            return transformation;
        }
        /// <summary>
        /// Splits the config into name or reference, version and parameter strings, then resolves
        /// them with the overload below. On a parse failure it returns null and trParameterS stays
        /// null.
        /// </summary>
        private ITransformationUpdatePlugin GetTransformationPluginId(string trConfig, out SclTransformationParameterS trParameterS)
        {
            ITransformationUpdatePlugin retPlugin = null;

            string trStrDomainOrName, trStrVersion, trStrParameterS;
            trStrDomainOrName = trStrVersion = trStrParameterS = null;
            trParameterS = null;
            if (SclTransformationUpdatePluginId.ParseTransformationConfig(trConfig, out trStrDomainOrName, out trStrVersion, out trStrParameterS))
            {
                retPlugin = GetTransformationPluginId(trStrDomainOrName, trStrVersion, trStrParameterS, out trParameterS);
            }

            return retPlugin;
        }
        /// <summary>
        /// Resolves in three steps: reading the version, choosing a plugin, and validating
        /// parameters. With a version, the first plugin whose key has that exact version and
        /// reference (or friendly name) is taken. Without a version, the highest version among all
        /// plugins with that reference (or friendly name) is taken.
        /// </summary>
        private ITransformationUpdatePlugin GetTransformationPluginId (string trStrDomainOrName, string trStrVersion, string trStrParameterS, out SclTransformationParameterS trParameterS)
        {
            ITransformationUpdatePlugin foundPlugin = null;
            ITransformationUpdatePlugin retPlugin = null;
            SclTransformationPluginReference reference = null;
            SclTransformationPluginVersion version = null;

            trParameterS = null;

            //1) Local variables set from input strings
            string friendlyName = null;
            bool canProceed = true;
            bool success = true;
            // An empty version leaves version null and success true, so the lookup ignores
            // versions. A non-empty version must parse, or success is false and no lookup is made.
            if (string.IsNullOrEmpty(trStrVersion))
            {
                canProceed = true;
            }
            else
            {
                success = SclTransformationPluginVersion.IsVersion(trStrVersion, out version);
            }

            //2) Use the local variables (version, reference, friendlyName) to extract the first plugin matching the input parameters
            if (canProceed || version != null)
            {
                if (success && TrUpPlugins != null)
                {
                    // Text that parses as a reference is matched on the key's reference; any other
                    // text is treated as a friendly name.
                    if (!SclTransformationPluginReference.IsReference(trStrDomainOrName, out reference))
                    {
                        friendlyName = trStrDomainOrName;   
                    }

                    // Look up in the list of TrU. The first matching criteria is selected. TrUPluginId list is fed by the plugin dlls.
                    if (version != null && reference != null)
                    {
                        // input version, input reference, plugin found
                        foundPlugin = TrUpPlugins.Find(id => id.GetPluginId().GetKey().Version.Equals(version) && id.GetPluginId().GetKey().GetReference().Equals(reference));
                    }
                    else if (version != null && friendlyName != null)
                    {
                        // input version, input friendlyName, plugin found 
                        foundPlugin = TrUpPlugins.Find(id => id.GetPluginId().GetKey().Version.Equals(version) && id.GetPluginId().FriendlyName.Equals(friendlyName));
                    }
                    else if (version == null && reference != null)
                    {
                        // input reference, plugin found 
                        var plugins = TrUpPlugins.FindAll(p => p.GetPluginId().GetKey().GetReference().Equals(reference));
                        if (plugins.Count > 0)  // one matching found at least
                        {
                            // lookup the first plugin encoutered
                            foundPlugin = plugins.First();

                            // lookup the plugin with the highest version now
                            foreach (var plugin in plugins)
                            {
                                // Strict greater-than keeps the earlier plugin on ties: versions
                                // 1.0, 2.1, 2.1 pick the first 2.1.
                                if (plugin.GetPluginId().GetKey().Version.CompareTo(foundPlugin.GetPluginId().GetKey().Version) > 0)
                                {
                                    foundPlugin = plugin;
                                }
                            }
                        }
                    }
                    else if (version == null && friendlyName != null)
                    {
                        // input friendlyName, plugin found 
                        var plugins = TrUpPlugins.FindAll(p => p.GetPluginId().FriendlyName.Equals(friendlyName));
                        // Same highest-version choice as the reference branch, but over plugins
                        // sharing the friendly name.
                        if (plugins.Count > 0)  // one matching found at least
                        {
                            // lookup the first plugin encoutered
                            foundPlugin = plugins.First();

                            // lookup the plugin with the highest version now
                            foreach (var plugin in plugins)
                            {
                                if (plugin.GetPluginId().GetKey().Version.CompareTo(foundPlugin.GetPluginId().GetKey().Version) > 0)
                                {
                                    foundPlugin = plugin;
                                }
                            }
                        }
                    }
                }
            }

            //3) Check parameterS and set output transformationParameterS and retPlugin
            if (foundPlugin != null)  // Transformation found
            {
                // Check if the parameters are supported by the plugin
                SclTransformationParameterS tmpTrParameterS = SclTransformationParameterS.Build(trStrParameterS);
                // The parameter object is built from the raw string and the matched plugin decides
                // whether it is acceptable. If it is rejected, the method returns null even though
                // a plugin matched.
                if (foundPlugin.ValidateParameterS(tmpTrParameterS))
                {
                    trParameterS = tmpTrParameterS;
                    retPlugin = foundPlugin;
                }
            }

            return retPlugin;
        }


        /// <summary>
        /// Configs that resolve to no transformation are skipped without notice. The result is
        /// null, not empty, when the input is null or nothing is kept.
        /// </summary>
        public List<SclTransformation> CreateTransformationList(string[] trConfigS, bool applyFilter = false, SclTransformationDefinition.SCL_TRANSFORMATION_CAT cat = SclTransformationDefinition.SCL_TRANSFORMATION_CAT.TRANSFORMATION_ALL, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin = SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.TRANSFORMATION_UPDATE_ALL)
        {            
            List<SclTransformation> l_transformations = null;

            if (trConfigS != null)
            {
                foreach (string trConfig in trConfigS)
                {
                    SclTransformation transformation = this.CreateTransformation(trConfig);

                    if (transformation != null)
                    {

                        bool added = false;

                        if (applyFilter)
                        {
                            // HasFlag is true only when the plugin's category and origin contain
                            // every bit set in cat and origin respectively.
                            if ((transformation.GetPluginTrCat().HasFlag(cat)) && (transformation.GetPluginTrUpdateOrigin().HasFlag(origin)))
                            {
                                added = true;
                            }
                        }
                        else
                        {
                            added = true;
                        }

                        if (added)
                        {
                            // The list is created on the first kept transformation, which is why
                            // the method returns null when none is kept.
                            if (l_transformations == null)
                            {
                                l_transformations = new List<SclTransformation>();
                            }

                            if (l_transformations != null)
                            {
                                l_transformations.Add(transformation);
                            }
                        }
                    }
                }
            }

            return l_transformations;
        }
        /// <summary>
        /// Splits the text with GetTransformationConfigList and builds without filtering. Returns
        /// null when the split gives null or no config resolves.
        /// </summary>
        public List<SclTransformation> CreateTransformationList(string trNameCommaList)
        {
            List<SclTransformation> l_transformations = null;

            List<string> transformationStrings = SclTransformationUpdatePluginId.GetTransformationConfigList(trNameCommaList);

            if (transformationStrings != null)
            {
                l_transformations = this.CreateTransformationList(transformationStrings.ToArray(), false);
            }

            return l_transformations;
        }
        /// <summary>
        /// Joins references with the separator between items, for example [A, B] gives "A",
        /// separator, "B". An empty list returns null rather than an empty string.
        /// </summary>
        public string FormatReference(List<SclTransformation> l)
        {
            string _trName = null;

            SclTransformation last_item = (l.Count > 0 ? l.Last() : null);
            foreach (SclTransformation item in l)
            {
                _trName += item.FormatReference();
                if (item != last_item)
                {
                    _trName += SclTransformationUpdatePluginId.FormatListTransformationSeparator.ToString();    // Add separator only when more items
                }
            }
            return _trName;
        }
        /// <summary>
        /// Same joining as FormatReference, using friendly names; an empty list also gives null.
        /// </summary>
        public string FormatFriendlyName(List<SclTransformation> l)
        {
            string _trName = null;

            SclTransformation last_item = (l.Count > 0 ? l.Last() : null);
            foreach (SclTransformation item in l)
            {
                _trName += item.FormatFriendlyName();
                if (item != last_item)
                {
                    _trName += SclTransformationUpdatePluginId.FormatListTransformationSeparator.ToString();    // Add separator only when more items
                }
            }
            return _trName;
        }

        /// <summary>
        /// Tries four ordinal, case-sensitive matches in order: full plugin reference, plugin
        /// friendly name, reference without version, and formatted friendly name. Each pass returns
        /// the first match in list order, and null if all four fail.
        /// </summary>
        public SclTransformation GetTransformation(List<SclTransformation> l, string trReferenceOrFriendlyName)
        {
            // Looking for the nameOrReference
            SclTransformation transformation = l.Find(item => item.GetPluginFormatReference() == trReferenceOrFriendlyName);

            // Looking for the friendlyname in the plugin
            if (transformation == null)
            {
                transformation = l.Find(item => item.GetTransformationPlugin().GetPluginId().FriendlyName == trReferenceOrFriendlyName);
            }
            
            // Looking for the NSIU reference without version
            if (transformation == null)
            {
                transformation = l.Find(item => item.GetTransformationPlugin().GetPluginId().GetKey().GetReference().Format() == trReferenceOrFriendlyName);
            }

            // Looking for the format friendlyname
            if (transformation == null)
            {
                transformation = l.Find(item => item.GetPluginFormatFriendlyName() == trReferenceOrFriendlyName);
            }

            return transformation;
        }
    }
}
