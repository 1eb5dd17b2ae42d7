/*
 * Describes a Courier language variant of a relay model, reading its header description, issue,
 * data model file name and supplier from the native library on first demand. LoadProperties reads
 * all four under the object's monitor and sets the loaded flag. Load and every property getter
 * call it while that flag reads false. IsLoaded only tries the lock, so a getter that finds it
 * held by another thread sees false, waits on the lock inside LoadProperties and reads the values
 * again. The DEBUG define keeps the empty-value warnings in every build.
 */
#define DEBUG
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Threading;


using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
    public class ACourierLangDesc : ALangDesc
    {
        protected bool m_bLoaded;
        
		protected string m_sHeaderDescription;
        
		protected string m_sIssue;
        
		protected string m_sDataModel;
        
		protected string m_sDataModelSupplier;

        /// <summary>
        /// Both accessors use TryEnter: when another thread holds the lock, the getter returns
        /// false and the setter drops the write. Because Monitor is reentrant, calls from the
        /// thread already inside LoadProperties succeed.
        /// </summary>
        protected bool IsLoaded
        {
			[return: MarshalAs(UnmanagedType.U1)]
			get
            {
                bool flag = !Monitor.TryEnter(this);
                bool result;
                if (flag)
                {
                    result = false;
                }
                else
                {
                    bool loaded = this.m_bLoaded;
                    Monitor.Exit(this);
                    result = loaded;
                }
                return result;
            }
            [param: MarshalAs(UnmanagedType.U1)]
			set
            {
                bool flag = !Monitor.TryEnter(this);
                if (!flag)
                {
                    this.m_bLoaded = value;
                    Monitor.Exit(this);
                }
            }
        }
        
		/// <summary>
		/// The reset to false happens before Enter, so it is skipped when another thread holds the
		/// lock. The four reads and the flag update then run under the lock, and an exception skips
		/// the step that sets the flag to true.
		/// </summary>
		protected void LoadProperties()
        {
            this.IsLoaded = false;
            Monitor.Enter(this);
            try
            {
                this.m_sHeaderDescription = this.GetHeaderDescription();
                this.m_sIssue = this.GetIssue();
                this.m_sDataModel = this.GetDataModel();
                this.m_sDataModelSupplier = this.GetDataModelSupplier();
                this.IsLoaded = true;
            }
            finally
            {
                Monitor.Exit(this);
            }
        }
        
		protected unsafe string GetHeaderDescription()
        {
            // The cast throws unless Parent is an ACourierRelayModel; the description comes from
            // the BK1 file type for this parent and language ID.
            string text = new string(ACourierFileDll.CFWGetDeviceDataModelDescription(((ACourierRelayModel)this.Parent).ID, base.ID, CFWFileType.CFWFileType_BK1));
            Debug.WriteIf(string.IsNullOrEmpty(text), "ALangDesc::HeaderDescription::get(): HeaderDescription empty.");
            return text;
        }
        
		protected unsafe string GetIssue()
        {
            // The issue looked up from the parent's model name is used first. The ID-based lookup
            // runs when there is no parent name or when that lookup returns empty.
            if (null != this.Parent && !string.IsNullOrEmpty(this.Parent.Name))
            {
                string text = new string(ACourierFileDll.CFWModelIssueFromModelNumber(Module1.MarshalCStringFromStringUTF8(this.Parent.Name)));
                if (!string.IsNullOrEmpty(text))
                {
                    return text;
                }
            }
            string text2 = new string(ACourierFileDll.CFWModelIssue(base.ID, CFWFileType.CFWFileType_BK1));
            Debug.WriteIf(string.IsNullOrEmpty(text2), "ALangDesc::Issue::get(): Issue empty.");
            return text2;
        }
        
		protected unsafe string GetDataModel()
        {
            string text = new string(ACourierFileDll.CFWGetDeviceDataModelFullPath(((ACourierRelayModel)this.Parent).ID, base.ID, CFWFileType.CFWFileType_BK1));
            // Only the file name part of the returned path is kept, without its directories.
            text = System.IO.Path.GetFileName(text);
            Debug.WriteIf(string.IsNullOrEmpty(text), "ALangDesc::DataModel::get(): DataModel empty.");
            return text;
        }
        
		protected unsafe string GetDataModelSupplier()
        {
            // The supplier name is derived by ACourierFile from the full path, not from the
            // trimmed file name.
            return ACourierFile.GetDataModelSupplierName(new string(ACourierFileDll.CFWGetDeviceDataModelFullPath(((ACourierRelayModel)this.Parent).ID, base.ID, CFWFileType.CFWFileType_BK1)));
        }
        
		public ACourierLangDesc(ARelayModel pParent)
        : base(pParent)
        {
            // If setting up the field throws, the flag stays false and the base Dispose runs for
            // the unfinished instance.
            bool flag = false;
            try
            {
                this.m_bLoaded = false;
                flag = true;
            }
            finally
            {
                if (!flag)
                {
                    base.Dispose(true);
                }
            }
        }
        
        /// <summary>
        /// Checking the flag first skips the lock when already loaded; the outer Enter is entered
        /// again inside LoadProperties.
        /// </summary>
        public void Load()
        {
            bool flag = !this.IsLoaded;
            if (flag)
            {
                Monitor.Enter(this);
                try
                {
                    this.LoadProperties();
                }
                finally
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Each getter loads all four values on first use, so reading any one of them fills the
        /// others too.
        /// </summary>
        public override string DataModel
        {
            get
            {
                bool flag = !this.IsLoaded;
                if (flag)
                {
                    this.LoadProperties();
                }
                return this.m_sDataModel;
            }
        }
        
		public override string HeaderDescription
        {
            get
            {
                bool flag = !this.IsLoaded;
                if (flag)
                {
                    this.LoadProperties();
                }
                return this.m_sHeaderDescription;
            }
        }
        
		public override string DataModelSupplier
        {
            get
            {
                bool flag = !this.IsLoaded;
                if (flag)
                {
                    this.LoadProperties();
                }
                return this.m_sDataModelSupplier;
            }
        }
        
		public override string Issue
        {
            get
            {
                bool flag = !this.IsLoaded;
                if (flag)
                {
                    this.LoadProperties();
                }
                return this.m_sIssue;
            }
        }
    }
}
