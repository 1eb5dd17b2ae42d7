using System;
using Studio.Data.Driver.File;
using global::System.Collections.ObjectModel;
using global::System.Collections;

namespace Studio.Data.Driver.Courier
{
    #region ACourierDNPRelayType

    /// <summary>
    /// Relay type for DNP device files, addressed by Idx rather than by an ID.
    /// </summary>
    public class ACourierDNPRelayType : ARelayType
    {
        private Int32 m_iIdx;

        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        #region Lifecycle

        public ACourierDNPRelayType()
            : base()
        {
            try
            {
                m_pModelsCollection = new ACourierDNPRelayModelCollection(this);
            }
            catch (Exception ex)
            {
                // Disposes the partly built type before rethrowing so a failed collection does not
                // leave it half-initialized.
                Dispose(true);
                throw;
            }
        }

        #endregion

        public Int32 Idx
        {
            get
            {
                return m_iIdx;
            }
            set
            {
                m_iIdx = value;
            }
        }

        public override int ProtocolType
        {
            get { return 1; }
        }
    }

    #endregion

    #region ACourierDNPRelayModel

    /// <summary>
    /// DNP relay model; Idx is its position as set by whoever fills the model collection.
    /// </summary>
    public class ACourierDNPRelayModel : ARelayModel
    {
        private Int32 m_iIdx;

        #region Error and Lifecycle

        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        public ACourierDNPRelayModel(ARelayType pParent)
            : base(pParent)
        {
            try
            {
                m_pLanguagesCollection = new ACourierDNPLangDescCollection(this);
            }
            catch (Exception ex)
            {
                // Disposes the partly built model before rethrowing.
                Dispose(true);
                throw;
            }
        }

        #endregion

        public Int32 Idx
        {
            get
            {
                return m_iIdx;
            }
            set
            {
                m_iIdx = value;
            }
        }
    }
    #endregion

    #region ACourierDNPLangDesc

    public class ACourierDNPLangDesc : ALangDesc
    {
        private Int32 m_iIdx;

        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        #region Lifecycle

        public ACourierDNPLangDesc(ARelayModel pParent)
            : base(pParent)
        {
        }

        #endregion

        public Int32 Idx
        {
            get
            {
                return m_iIdx;
            }
            set
            {
                m_iIdx = value;
            }
        }

        /// <summary>
        /// The supplier name comes from the DNP file helper rather than from this item, so every
        /// DNP language reports the same supplier.
        /// </summary>
        public override string DataModelSupplier
        {
            get
            {
                // An empty string is passed as the argument to the helper call.
                string temp = string.Empty;
                return ACourierDNPFile.GetDataModelSupplierName(temp);
            }
        }
    }
    #endregion

    #region ACourierDNPLangDescCollection
    /// <summary>
    /// Adds no loading logic of its own, so filling it is left to the base collection.
    /// </summary>
    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierDNPLangDescCollection : ALangDescCollection
    {
        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        public ACourierDNPLangDescCollection(ACourierDNPRelayModel pParent)
            : base(pParent)
        {}
    }
    #endregion

    #region ACourierDNPRelayModelCollection

    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierDNPRelayModelCollection : ARelayModelCollection
    {
        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        public ACourierDNPRelayModelCollection(ACourierDNPRelayType pParent)
            : base(pParent)
        { }
    }
    #endregion

    #region ACourierDNPRelayTypeCollection

    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierDNPRelayTypeCollection : ARelayTypeCollection
    {
        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        /// <summary>
        /// Distinguishes the DNP family from the others (1 and 5).
        /// </summary>
        public override int FeatureId
        {
            get
            {
                return 6;
            }
        }
    }
    #endregion


    /// <summary>
    /// Process-wide holder for DNP relay types, created once by the static constructor.
    /// </summary>
    public class ACourierDNPRelays
    {
        #region Class Data
        private static readonly ACourierDNPRelayTypeCollection collection;
        #endregion

        static ACourierDNPRelays()
        {
            collection = new ACourierDNPRelayTypeCollection();
        }

        /// <summary>
        /// Loads on first read; later reads return the same instance without reloading.
        /// </summary>
        public static ACourierDNPRelayTypeCollection Types
        {
            get
            {
                // The check and the load are not locked, so two threads reading together may both
                // call Load.
                if (!collection.IsLoaded)
                {
                    collection.Load();
                }

                return collection;
            }
        }
    }
}
