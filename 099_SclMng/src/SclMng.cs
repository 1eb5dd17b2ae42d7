/*
 * Loads plugin types from the assemblies in a folder and runs SCL update transformations over the
 * IEDs of one input SCL file. SclTransformation pairs an update plugin with an optional parameter
 * set and turns both into a reference string. SclTransformationEngine keeps a list of
 * transformations added through its API and lazily parses the input file into a cached SclRoot.
 * Its Execute2 method first replays the steps already recorded on each IED, then applies the API
 * list, and records every reference that changed something. SclMngOptions controls schema
 * validation, whether an unchanged file is written, and where the per-IED non-SCL output goes.
 */
using SclMng.Core;
using SclMng.Plugin;
using System;
using System.Xml.Linq;
using NLog;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace SclMng
{
    /// <summary>
    /// Generic loader that creates an instance of each concrete class implementing interface T,
    /// found in the assemblies of one folder.
    /// </summary>
    public static class SclGenericPluginLoader<T>
    {
        /// <summary>
        /// Returns null when the folder does not exist, and an empty collection when it exists but
        /// nothing matches. pattern is a Directory.GetFiles search pattern such as "*.dll". Each
        /// plugin class needs a public parameterless constructor, because
        /// Activator.CreateInstance(type) builds it.
        /// </summary>
        public static ICollection<T> LoadPlugins(string path, string pattern)
        {
            if (Directory.Exists(path))
            {
                string[] dlls = Directory.GetFiles(path, pattern);
                ICollection<Assembly> assemblies = new List<Assembly>(dlls.Length);

                foreach (string dll in dlls)
                {
                    // GetAssemblyName throws for a matching file that isn't a managed assembly;
                    // such files are skipped.
                    AssemblyName an;
                    try
                    {
                        an = AssemblyName.GetAssemblyName(dll);
                    }
                    catch (BadImageFormatException)
                    {
                        continue;
                    }
                    // Exceptions from Assembly.Load are not caught, so one of them aborts the
                    // whole call.
                    Assembly assembly = Assembly.Load(an);
                    assemblies.Add(assembly);
                }

                Type puginType = typeof(T);
                ICollection<Type> pluginTypes = new List<Type>();
                foreach (Assembly assembly in assemblies)
                {
                    // A ReflectionTypeLoadException from GetTypes drops the whole assembly: none
                    // of its types are kept, even those that did load.
                    try
                    {
                        if (assembly != null)
                        {
                            Type[] types = assembly.GetTypes();

                            foreach (Type type in types)
                            {
                                // Interfaces and abstract classes are excluded because Activator
                                // cannot instantiate them. GetInterface looks T up by its full
                                // name among the interfaces the type implements.
                                if (!type.IsInterface &&
                                    !type.IsAbstract &&
                                    (type.GetInterface(puginType.FullName) != null))
                                {
                                    pluginTypes.Add(type);
                                }
                            }
                        }
                    }
                    catch (ReflectionTypeLoadException)
                    {
                    }
                }

                ICollection<T> plugins = new List<T>(pluginTypes.Count);
                foreach (Type type in pluginTypes)
                {
                    // Each matching type yields one new instance, in the order found. An exception
                    // thrown by a constructor propagates out of LoadPlugins.
                    T plugin = (T)Activator.CreateInstance(type);
                    plugins.Add(plugin);
                }

                return plugins;
            }
            return null;
        }
    }



    /// <summary>
    /// One configured update step: an update plugin plus an optional parameter set, built only
    /// through Create. ExecuteUpdateIed compares its reference string with the strings recorded on
    /// an IED and records it after a change.
    /// </summary>
    public class SclTransformation
    {
        private ITransformationUpdatePlugin Plugin_ = null;
        private SclTransformationParameterS ParameterS_ = null;

        /// <summary>
        /// Parameters may be null; AddParameter creates them on demand.
        /// </summary>
        private SclTransformation(ITransformationUpdatePlugin plugin, SclTransformationParameterS trParameters)
        {
            Plugin_ = plugin;
            ParameterS_ = trParameters;
        }

        public static SclTransformation Create(ITransformationUpdatePlugin plugin, SclTransformationParameterS trParameters)
        {
            return new SclTransformation(plugin, trParameters);
        }

        public string GetPluginFormatReference()
        {
            return Plugin_.GetPluginId().FormatReference();
        }

        public string GetPluginFormatFriendlyName()
        {
            return Plugin_.GetPluginId().FormatFriendlyName();
        }

        /// <summary>
        /// Always reports the update category, whatever the plugin says about itself.
        /// </summary>
        public SclTransformationDefinition.SCL_TRANSFORMATION_CAT GetPluginTrCat()
        {
            return SclTransformationDefinition.SCL_TRANSFORMATION_CAT.TRANSFORMATION_UPDATE;
        }

        public SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN GetPluginTrUpdateOrigin()
        {
            return Plugin_.GetPluginId().SuppotedTrUpOrigin;
        }

        /// <summary>
        /// Returns null when no parameter set exists, and FormatTransformation then receives null
        /// as the parameter part.
        /// </summary>
        public string GetFormatParameterS()
        {
            string str = null;
            if (ParameterS_ != null)
            {
                str = ParameterS_.Format();
            }
            return str;
        }

        public SclTransformationParameterS GetTransformationParameterS()
        {
            return ParameterS_;
        }

        public ITransformationUpdatePlugin GetTransformationPlugin()
        {
            return Plugin_;
        }

        /// <summary>
        /// Builds the identity string for this step from the plugin reference and the formatted
        /// parameters. Any change to either part makes a previously applied step look new to
        /// ExecuteUpdateIed.
        /// </summary>
        public string FormatReference()
        {
            string pluginReference = GetPluginFormatReference();
            string parametersReference = GetFormatParameterS();
            return SclTransformationUpdatePluginId.FormatTransformation(pluginReference,parametersReference);
        }
        /// <summary>
        /// Combines the plugin's friendly name with the same Format() text used in FormatReference,
        /// for display.
        /// </summary>
        public string FormatFriendlyName()
        {
            string pluginFriendlyName = GetPluginFormatFriendlyName();
            string parametersFriendlyName = GetFormatParameterS();
            return SclTransformationUpdatePluginId.FormatTransformation(pluginFriendlyName, parametersFriendlyName);
        }

        /// <summary>
        /// Builds an empty parameter set with Build(null) on first use, so a transformation created
        /// without parameters can still take some. Its reference string changes accordingly.
        /// </summary>
        public void AddParameter(SclTransformationParameter parameter)
        {
            if (ParameterS_ == null)
            {
                ParameterS_ = SclTransformationParameterS.Build(null);
            }
            ParameterS_.Add(parameter, false);
        }
    }

    /// <summary>
    /// Runs update transformations over one input SCL file that existed when Create was called. The
    /// API transformation list, the cached root and the SclMng that launches plugins are all per
    /// instance.
    /// </summary>
    public class SclTransformationEngine : System.ComponentModel.Component
    {
        /// <summary>
        /// Created only by the container constructor; Dispose frees it when present.
        /// </summary>
        private System.ComponentModel.Container Components = null;
        /// <summary>
        /// Wraps ReportProgress as a SendOrPostCallback so progress can be posted to a
        /// synchronization context. It stays null unless the container constructor ran.
        /// </summary>
        private System.Threading.SendOrPostCallback onProgressReportDelegate = null;
        /// <summary>
        /// Handlers are invoked with the event args only, without a sender, unlike
        /// TransformationEngineCreateCompleted.
        /// </summary>
        public event
            ProgressChangedEventHandler ProgressChanged;

        private System.Threading.SendOrPostCallback onCompletedDelegate = null;
        public event
            TransformationEngineCreateCompletedEventHandler TransformationEngineCreateCompleted;

        private System.IO.FileInfo InputFileInfo = null;
        /// <summary>
        /// Cached parse of the input file. Whichever of the listing methods or Execute2 runs first
        /// builds it, and later calls reuse it.
        /// </summary>
        private SclRoot SclRoot = null;
        /// <summary>
        /// Transformations added through the API, in insertion order, with no reference added
        /// twice.
        /// </summary>
        List<SclTransformation> TransformationUpdateList = null;
        /// <summary>
        /// Stores the input file and the SclMng; the file is not parsed here.
        /// </summary>
        private SclTransformationEngine(SclMng sclmng,System.IO.FileInfo inputFileInfo)
        {
            InputFileInfo = inputFileInfo;
            SclRoot = null;
            SclMng = sclmng;
            TransformationUpdateList = new List<SclTransformation>();
        }

        /// <summary>
        /// Registers the engine in the container so it is disposed with it, and creates the
        /// callbacks that raise the two events.
        /// </summary>
        private SclTransformationEngine(System.ComponentModel.IContainer container, SclMng sclmng, System.IO.FileInfo inputFileInfo)
            : this(sclmng,inputFileInfo)
        {
            container.Add(this);
            Components = new System.ComponentModel.Container();
            onProgressReportDelegate = new System.Threading.SendOrPostCallback(ReportProgress);
            onCompletedDelegate = new System.Threading.SendOrPostCallback(CreateCompleted);
        }

        /// <summary>
        /// Components is null unless the container constructor ran, hence the check.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (Components != null))
            {
                Components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Target of onCompletedDelegate. If the state is not a
        /// TransformationEngineCreateCompletedEventArgs, the `as` cast yields null and the handlers
        /// receive null.
        /// </summary>
        private void CreateCompleted(
                object operationState)
        {
            TransformationEngineCreateCompletedEventArgs e =
                   operationState as TransformationEngineCreateCompletedEventArgs;

            OnTransformationEngineCreateCompleted(e);
        }

        protected void OnTransformationEngineCreateCompleted(
            TransformationEngineCreateCompletedEventArgs e)
        {
            if (TransformationEngineCreateCompleted != null)
                TransformationEngineCreateCompleted(this, e);
        }

        /// <summary>
        /// Target of onProgressReportDelegate. A state of another type reaches the handlers as
        /// null.
        /// </summary>
        private void ReportProgress(object state)
        {
            System.ComponentModel.ProgressChangedEventArgs e =
                    state as System.ComponentModel.ProgressChangedEventArgs;
            OnProgressChanged(e);
        }

        protected void OnProgressChanged(System.ComponentModel.ProgressChangedEventArgs e)
        {
            if (ProgressChanged != null)
                ProgressChanged(e);
        }

        /// <summary>
        /// Returns null when the input file does not exist, so callers must check the result before
        /// use.
        /// </summary>
        public static SclTransformationEngine Create(System.ComponentModel.IContainer container,SclMng sclmng,string inputFileName)
        {
            SclTransformationEngine ste = null;
            FileInfo inputFileInfo = new FileInfo(inputFileName);

            if(inputFileInfo.Exists)
            {
                ste = new SclTransformationEngine(sclmng,inputFileInfo);
            }

            return ste;
        }

        public static SclTransformationEngine Create(SclMng sclmng,string inputFileName)
        {
            return Create(null, sclmng, inputFileName);
        }

        /// <summary>
        /// Returns false for a transformation already in the list. SclTransformation defines no
        /// Equals, so Contains compares references, and two separately created transformations with
        /// equal reference strings are both added.
        /// </summary>
        public bool AddTransformationUpdate(SclTransformation sclTransformation)
        {
            bool ret = false;

            if(!TransformationUpdateList.Contains(sclTransformation))
            {
                TransformationUpdateList.Add(sclTransformation);
                ret = true;
            }

            return ret;
        }

        /// <summary>
        /// Every element is attempted, but only the last element's result is returned. For example,
        /// [a, a] gives false, [a, b] with a already present gives true, and an empty list gives
        /// true.
        /// </summary>
        public bool AddTransformationUpdate(List<SclTransformation> sclTransformationList)
        {
            bool ret = true;

            foreach (SclTransformation sclTransformation in sclTransformationList)
            {
                ret = AddTransformationUpdate(sclTransformation);
            }

            return ret;
        }

        /// <summary>
        /// Read-only view over the live list, so later additions show through it.
        /// </summary>
        public System.Collections.ObjectModel.ReadOnlyCollection<SclTransformation> GetTransformationUpdateList()
        {
            return TransformationUpdateList.AsReadOnly();
        }

        /// <summary>
        /// Lists the steps recorded on the named IED, built with the given category and origin. If
        /// nothing is cached, it parses the file with BuildSclRootLite. Returns null when parsing
        /// fails, iedName is null or CreateTransformationList returns null.
        /// </summary>
        public System.Collections.ObjectModel.ReadOnlyCollection<SclTransformation> GetInternalTransformationUpdateList(string iedName, SclTransformationDefinition.SCL_TRANSFORMATION_CAT cat = SclTransformationDefinition.SCL_TRANSFORMATION_CAT.TRANSFORMATION_UPDATE,
            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin = SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.TRANSFORMATION_UPDATE_INTERNAL)
        {
            System.Collections.ObjectModel.ReadOnlyCollection<SclTransformation> list = null;
            if (SclRoot == null)
            {
                SclRoot = SclRoot.BuildSclRootLite(InputFileInfo, null);
            }

            if((SclRoot != null) && (iedName != null))
            {
                List<string> itStrList = SclRoot.GetTransformationStrList(iedName);
                List<SclTransformation> itList = SclMng.CreateTransformationList(itStrList.ToArray(), true, cat, origin);
                if(itList != null)
                {
                    list = itList.AsReadOnly();
                }
            }
            return list;
        }

        /// <summary>
        /// Same for one IED element; the caller must already have built SclRoot.
        /// </summary>
        private System.Collections.ObjectModel.ReadOnlyCollection<SclTransformation> GetInternalTransformationUpdateList(XElement elem_ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT cat = SclTransformationDefinition.SCL_TRANSFORMATION_CAT.TRANSFORMATION_UPDATE,
            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin = SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.TRANSFORMATION_UPDATE_INTERNAL)
        {
            System.Collections.ObjectModel.ReadOnlyCollection<SclTransformation> list = null;
            
            List<string> itStrList = SclRoot.GetTransformationStrList(elem_ied);
            List<SclTransformation> itList = SclMng.CreateTransformationList(itStrList.ToArray(), true, cat, origin);
            if (itList != null)
            {
                list = itList.AsReadOnly();
            }

            return list;
        }

        /// <summary>
        /// Maps each IED's name attribute to its recorded steps. Returns null when the root cannot
        /// be built or has no IED elements. IEDs with no steps are left out, so the map can be
        /// empty. Two IED elements with the same name make Dictionary.Add throw.
        /// </summary>
        public Dictionary<string, System.Collections.ObjectModel.ReadOnlyCollection<SclTransformation>> GetInternalTransformationUpdateList(SclTransformationDefinition.SCL_TRANSFORMATION_CAT cat = SclTransformationDefinition.SCL_TRANSFORMATION_CAT.TRANSFORMATION_UPDATE,
            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin = SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.TRANSFORMATION_UPDATE_INTERNAL)
        {        
            Dictionary<string, System.Collections.ObjectModel.ReadOnlyCollection<SclTransformation>> l = null;
            if (SclRoot == null)
            {
                SclRoot = SclRoot.BuildSclRootLite(InputFileInfo, null);
            }

            if (SclRoot != null)
            {
                List<XElement> xelem_ieds = SclRoot.GetXElemIEDs();
                if(xelem_ieds.Count > 0)
                {
                    l = new Dictionary<string, System.Collections.ObjectModel.ReadOnlyCollection<SclTransformation>>(xelem_ieds.Count);
                }
                foreach (XElement xelem_ied in xelem_ieds)
                {
                    System.Collections.ObjectModel.ReadOnlyCollection<SclTransformation> list = GetInternalTransformationUpdateList(xelem_ied, cat, origin);
                    if((list != null) && (list.Count > 0))
                    {
                        l.Add(xelem_ied.Attribute(SclDef.SCL_A_name).Value, list);
                    }
                }
            }
            return l;
        }

        /// <summary>
        /// Applies one pass of steps to one IED and reports through changeDetected whether any
        /// plugin changed it. With the internal origin, the steps are rebuilt from the references
        /// recorded on the IED and replayed every time. With the API origin, the engine's list is
        /// applied once only. Returns true when every step succeeded, including when there is
        /// nothing to run.
        /// </summary>
        private bool ExecuteUpdateIed(Core.IED ied,bool isFirst, 
            bool isLast, List<SclTransformation> toDo,
            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN origin,out bool changeDetected)
        {
            bool ret = true;
            SclRoot isclRoot = ied.GetSCL().GetRoot();
            List<SclTransformation> trUPList = null;
            // References recorded on this IED by earlier updates; they serve both as the internal
            // step list and as the once-only guard.
            List<string> updateToolsStrList = isclRoot.GetTransformationStrList(ied);
            changeDetected = false;
            bool updateOnceOnly = false;
            if (origin == SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.TRANSFORMATION_UPDATE_API)
            {
                updateOnceOnly = true;
                trUPList = TransformationUpdateList;
            }
            else if (origin == SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.TRANSFORMATION_UPDATE_INTERNAL)
            {
                updateOnceOnly = false;
                if (updateToolsStrList != null)
                {
                    trUPList = SclMng.CreateTransformationList(updateToolsStrList.ToArray(), true, SclTransformationDefinition.SCL_TRANSFORMATION_CAT.TRANSFORMATION_UPDATE, origin);
                }
            }

            if (trUPList != null)
            {
                foreach (SclTransformation sclTransformation in trUPList)
                {
                    // An API step whose reference is already recorded makes the whole IED fail
                    // instead of being skipped, and Execute2 then stops and returns null.
                    if (updateOnceOnly && (updateToolsStrList != null) && updateToolsStrList.Contains(sclTransformation.FormatReference()))
                    {
                        ret = false;
                        break;
                    }

                    bool trChangeDetected;
                    // isFirst and isLast tell the plugin where this IED sits in the document's IED
                    // sequence.
                    ret = SclMng.LaunchTransformationUpdatePlugin(ied, isFirst, isLast, sclTransformation, origin, out trChangeDetected);

                    if (!ret)
                    {
                        // Steps after a failing one are not run, and steps already run on this IED
                        // keep their effects.
                        break;
                    }

                    // Only steps that changed something are recorded, with updateOnceOnly passed
                    // along.
                    if (trChangeDetected)
                    {
                        changeDetected = true;
                        isclRoot.UpdateToolsInfo(ied, sclTransformation.FormatReference(), updateOnceOnly);
                    }
                }
            }

            return ret;
        }

        /// <summary>
        /// Runs the update and writes the result into an existing directory. Returns false when the
        /// directory is null or missing, when the run fails, or when Write returns null.
        /// outputFilename stays null unless a file was written.
        /// </summary>
        public bool Execute(string outputDirectoryName, out string outputFilename, SclMngOptions options = null)
        {
            bool ret = false;
            outputFilename = null;

            if (outputDirectoryName != null)
            {
                System.IO.DirectoryInfo outputDirectoryInfo = new System.IO.DirectoryInfo(outputDirectoryName);
                if (outputDirectoryInfo.Exists)
                {
                    // Null options mean defaults, and the defaults write even an unchanged file.
                    SclMngOptions sclmngOptions = (options == null)? new SclMngOptions() : options;

                    SclRoot sclRoot = Execute2(sclmngOptions);

                    if(sclRoot != null)
                    {
                        // Equivalent to SclUpdated || WriteSclFileIfNoChange. With SclUpdated
                        // false and the option off, nothing is written and the call still
                        // succeeds.
                        if ((!sclRoot.SclUpdated && sclmngOptions.WriteSclFileIfNoChange) || sclRoot.SclUpdated)
                        {
                            outputFilename = sclRoot.Write(outputDirectoryInfo,sclmngOptions.AddPostfixToSingleIEDSclFilename);
                            ret = (outputFilename != null) ? true : false;
                        }
                        else
                        {
                            ret = true;
                        }
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Runs the update without writing the SCL file and returns the document, or null on
        /// failure. Execute2 still writes the non-SCL output when the options name a folder, and
        /// the default options name the temp folder.
        /// </summary>
        public XDocument Execute(SclMngOptions options = null)
        {
            XDocument xdoc = null;
            SclRoot sclRoot = Execute2(options);

            if(sclRoot != null)
            {
                xdoc = sclRoot.GetXDocument();
            }

            return xdoc;
        }

        /// <summary>
        /// Core run: optional input validation, a pass replaying recorded steps on every IED, a
        /// pass applying the API list on every IED, optional output validation, then the non-SCL
        /// output. Any failure stops the sequence and returns null. On success it returns the
        /// cached root itself, marked SclUpdated if any IED changed.
        /// </summary>
        private SclRoot Execute2(SclMngOptions options = null)
        {
            SclRoot sclRootUpdated = null;
            SclRoot sclRootTarget = null;
            bool changeDetected = false;

            // Parses fully only when nothing is cached. A root built earlier by BuildSclRootLite
            // in a listing method is reused as is.
            if (SclRoot == null)
            {
                SclRoot = SclRoot.BuildSclRoot(InputFileInfo, null);
            }

            sclRootTarget = SclRoot;

            if (sclRootTarget != null)
            {
                bool ret = true;
                bool isFirst = false;
                bool isLast = false;

                SclMngOptions realOptions = new SclMngOptions();
                if(options != null)
                {
                    realOptions = options;
                }

                if (realOptions.ValidateInput)
                {
                    ret = SclMng.LaunchSchemaPlugin(sclRootTarget);
                }

                // i counts IEDs so the first and last can be flagged. With three IEDs, i = 0 gives
                // isFirst and i = 2 gives isLast; a single IED is both.
                int i = 0;
                if (ret)
                {
                    foreach (Core.IED ied in sclRootTarget.GetSCL().GetIEDs())
                    {
                        isLast = (i == (sclRootTarget.GetSCL().GetIEDs().Count - 1)) ? true : false;
                        isFirst = (i == 0) ? true : false;
                        // Internal pass: each IED replays the steps already recorded on it.
                        ret = ExecuteUpdateIed(ied, isFirst, isLast, TransformationUpdateList, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.TRANSFORMATION_UPDATE_INTERNAL,out changeDetected);
                        if (!ret)
                        {
                            break;
                        }
                        i++;
                        if (changeDetected)
                        {
                            sclRootTarget.SclUpdated = true;
                        }
                    }
                }
                // The API pass runs only after every IED's internal pass succeeded, so API steps
                // see the replayed state.
                if (ret)
                {
                    i = 0;
                    foreach (Core.IED ied in sclRootTarget.GetSCL().GetIEDs())
                    {
                        isLast = (i == (sclRootTarget.GetSCL().GetIEDs().Count - 1)) ? true : false;
                        isFirst = (i == 0) ? true : false;
                        ret = ExecuteUpdateIed(ied, isFirst, isLast, TransformationUpdateList,
                            SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.TRANSFORMATION_UPDATE_API, out changeDetected);
                        if (!ret)
                        {
                            break;
                        }
                        i++;
                        // A failing IED breaks before this check, but the run then returns null,
                        // so SclUpdated only matters for successful runs.
                        if (changeDetected)
                        {
                            sclRootTarget.SclUpdated = true;
                        }
                    }
                }

                if (ret && realOptions.ValidateOutput)
                {
                    ret = SclMng.LaunchSchemaPlugin(sclRootTarget);
                }

                // Default options point NoSclGenerationPath at the temp folder, so this write
                // happens unless SetNoSclGenerationPath(null) cleared it.
                if(ret && (realOptions.NoSclGenerationPath != null))
                {
                    ret = sclRootTarget.WriteAllNoSclGeneration(realOptions.NoSclGenerationPath);
                }

                if (ret)
                {
                    sclRootUpdated = sclRootTarget;
                }
            }
            return sclRootUpdated;
        }

        private static NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Launches the plugins, runs the schema validation and builds step lists from reference
        /// strings for this engine.
        /// </summary>
        private SclMng SclMng = null;
    }

    /// <summary>
    /// Progress args carrying one extra integer, exposed as LatestPrimeNumber; the constructor
    /// always overwrites its initial value.
    /// </summary>
    public class TransformationEngineCreateProgressChangedEventArgs : System.ComponentModel.ProgressChangedEventArgs
    {
        int latestPrimeNumberValue = 1;

        public TransformationEngineCreateProgressChangedEventArgs(
            int latestPrime, int progressPercentage, object userToken)
            : base(progressPercentage, userToken)
        {
            latestPrimeNumberValue = latestPrime;
        }

        public int LatestPrimeNumber
        {
            get { return latestPrimeNumberValue; }
        }
    }

    /// <summary>
    /// Settings for one Execute call. A fresh instance validates input and output, writes unchanged
    /// files, adds the single-IED postfix and sends non-SCL output to the temp folder.
    /// </summary>
    public class SclMngOptions
    {
        private bool ValidateInput_;
        private bool ValidateOutput_;
        private bool AddPostfixToSingleIEDSclFilename_;
        private bool WriteSclFileIfNoChange_;
        private System.IO.DirectoryInfo NoSclGenerationPath_;

        public bool ValidateInput
        {
            get
            {
                return ValidateInput_;
            }
            set
            {
                ValidateInput_ = value;
            }
        }

        public bool ValidateOutput
        {
            get
            {
                return ValidateOutput_;
            }
            set
            {
                ValidateOutput_ = value;
            }
        }
        
        public bool AddPostfixToSingleIEDSclFilename
        {
            get
            {
                return AddPostfixToSingleIEDSclFilename_;
            }
            set
            {
                AddPostfixToSingleIEDSclFilename_ = value;
            }
        }

        public bool WriteSclFileIfNoChange
        {
            get
            {
                return WriteSclFileIfNoChange_;
            }
            set
            {
                WriteSclFileIfNoChange_ = value;
            }
        }

        /// <summary>
        /// Read-only; change it through SetNoSclGenerationPath, which checks that the folder
        /// exists.
        /// </summary>
        public System.IO.DirectoryInfo NoSclGenerationPath
        {
            get
            {
                return NoSclGenerationPath_;
            }
        }

        /// <summary>
        /// Null clears the path, which turns off the non-SCL output in Execute2. An existing folder
        /// is stored. A missing one returns false and leaves the previous value, by default the
        /// temp folder.
        /// </summary>
        public bool SetNoSclGenerationPath(string path)
        {
            bool ret = true;

            if(path != null)
            {
                System.IO.DirectoryInfo di = new System.IO.DirectoryInfo(path);
                if(!di.Exists)
                {
                    ret = false;
                }
                else
                {
                    NoSclGenerationPath_ = di;
                }
            }
            else
            {
                NoSclGenerationPath_ = null;
            }

            return ret;
        }

        public SclMngOptions()
        {
            ValidateInput_ = true;
            ValidateOutput_ = true;
            WriteSclFileIfNoChange = true;
            AddPostfixToSingleIEDSclFilename = true;
            NoSclGenerationPath_ = new System.IO.DirectoryInfo(System.IO.Path.GetTempPath());
        }

        /// <summary>
        /// Factory equivalent to calling the constructor.
        /// </summary>
        public static SclMngOptions Build()
        {
            return new SclMngOptions();
        }
    }
}
