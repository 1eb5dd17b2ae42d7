/*
 * Holds shared state for a dialog that converts a settings file: a file proxy, a list of
 * data-model entries and a log file path. Derived presenters supply list building, output naming
 * and the conversion itself through the abstract members. The base derives the device, lowercase
 * extension and default log path from the proxy.
 */
#region

using System;
using System.Collections.Generic;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.View.Library;

#endregion

namespace Studio.View.Module.Document.Dialogs {
    public class DataModelStruct {
        public string type;
        public string model;
        public string lang;
        public string dataModel;
        public object Tag;
    }

    public abstract class DialogConvertSettingsFilePresenterBase : GenericPresenter<IDialogConvertSettingsFile> {
        private IFileProxy mProxy;
        protected IFileProxy Proxy {
            get => mProxy;
            set => mProxy = value;
        }

        public const string LogFileExt = ".txt";

        /// <summary>
        /// Each read walks up from the proxy's data to the first DataDevice parent and caches it in
        /// mDevice. It returns null when there is no proxy or no data.
        /// </summary>
        public DataDevice Device {
            get {
                if(Proxy == null || Proxy.Data == null)
                    return null;

                mDevice = Proxy.Data.GetFirstParentByType<DataDevice>();
                return mDevice;
            }
        }

        protected DialogConvertSettingsFilePresenterBase(IDialogConvertSettingsFile view) : base(view) { }

        public string FileExt {
            get {
                if(mProxy == null || mProxy.TypedData == null)
                    return string.Empty;

                // For example, "Setup.XML" gives ".xml". A name without an extension yields an
                // empty string.
                string ext = System.IO.Path.GetExtension(mProxy.TypedData.Name);
                if(!string.IsNullOrEmpty(ext))
                    ext = ext.ToLower();

                return ext;
            }
        }

        public virtual string LogFilePath {
            get {
                // The default is built lazily, so "a.set" becomes "a.set.txt". Assigning null
                // stores an empty string, which makes the next read rebuild the default.
                if(string.IsNullOrEmpty(mLogFilePath) && mProxy != null)
                    mLogFilePath = mProxy.Path + LogFileExt;

                return mLogFilePath;
            }
            set {
                if(value == null) {
                    mLogFilePath = string.Empty;
                    return;
                }

                mLogFilePath = value;
            }
        }

        /// <summary>
        /// This reflects the mWasLogGenerated flag rather than checking the disk.
        /// </summary>
        public bool LogFileExists => mWasLogGenerated;

        public List<DataModelStruct> DataModelsList => mDMList;

        protected bool mWasLogGenerated;

        public abstract string GenerateFileName(DataModelStruct dms);
        public abstract void BuildDatamodelsList(IFileProxy proxy);
        public abstract void Convert(DataModelStruct dms, string path, bool addUserNotes);

        /// <summary>
        /// DataModelsList exposes this one list instance directly, so callers can modify it.
        /// </summary>
        private readonly List<DataModelStruct> mDMList = new List<DataModelStruct>();
        private string mLogFilePath = string.Empty;

        private DataDevice mDevice;
    }
}
