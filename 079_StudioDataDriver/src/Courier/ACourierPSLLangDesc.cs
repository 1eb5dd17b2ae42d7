/*
 * Represents one language of a PSL relay model and fetches that language's data-model description
 * from the bridge the first time it is needed. The description is loaded either by Load or on the
 * first read of HeaderDescription, and it is cached in m_sHeaderDescription, with m_bLoaded
 * marking the cache as valid. Load, LoadProperties and IsLoaded all lock on the instance itself.
 * Because Monitor is reentrant, the nested enters made by a single thread all succeed.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;
    using System.Runtime.InteropServices;
    using System.Threading;

    public class ACourierPSLLangDesc : ALangDesc
    {
        protected bool m_bLoaded;
        protected string m_sHeaderDescription;

        public ACourierPSLLangDesc(ARelayModel pParent) : base(pParent)
        {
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
        /// Does nothing once the description is loaded; otherwise it holds the lock for the whole
        /// fetch done by LoadProperties.
        /// </summary>
        public void Load()
        {
            if (!this.IsLoaded)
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

        protected void LoadProperties()
        {
            // Cleared first, so if the native call throws, IsLoaded stays false and the next read
            // tries again.
            this.IsLoaded = false;
            Monitor.Enter(this);
            try
            {
                this.m_sHeaderDescription = this.GetHeaderDescription();
                this.IsLoaded = true;
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        protected unsafe string GetHeaderDescription()
        {
            // The parent is cast to ACourierPSLRelayModel, so this class needs a parent of that
            // type. The parent's ID and this language's ID are the indices under which the bridge
            // listed them.
            string description = new string(ACourierPSLDll.CFWGetDeviceDataModelDescription(((ACourierPSLRelayModel) base.Parent).ID, this.ID, CFWFileType.CFW_MDB_MEASUREMENT_FILE));
            System.Diagnostics.Debug.WriteIf(string.IsNullOrEmpty(description), "ALangDesc::HeaderDescription::get(): HeaderDescription empty.");
            return description;
        }

        public override string HeaderDescription
        {
            get
            {
                if (!this.IsLoaded)
                {
                    this.LoadProperties();
                }
                return this.m_sHeaderDescription;
            }
        }

        protected bool IsLoaded
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // TryEnter does not wait. It succeeds on the thread that already holds the lock,
                // but while another thread holds it the getter reports false and the caller loads
                // again.
                if (Monitor.TryEnter(this))
                {
                    bool loaded = this.m_bLoaded;
                    Monitor.Exit(this);
                    return loaded;
                }
                return false;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                // While another thread holds the lock, the assigned value is not written.
                if (Monitor.TryEnter(this))
                {
                    this.m_bLoaded = value;
                    Monitor.Exit(this);
                }
            }
        }

        public override string DataModelSupplier
        {
            get
            {
                return string.Empty;
            }
        }
    }
}
