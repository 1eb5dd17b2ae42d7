/*
 * Mirrors the DNP bridge's catalogue as a three-level tree of relay types, their models and the
 * models' languages. Each level's collection asks the bridge for a count and then for one name per
 * index. It stores that index in the new item's Idx, so deeper queries can pass the chain of
 * parent indices back to the bridge. ACourierDNPRelays keeps one shared type collection and fills
 * it on first access to Types. Every collection loads only while DriverManager reports the DNP
 * bridge initialized.
 */
using System;
using Studio.Data.Driver.File;
using global::System.Collections.ObjectModel;
using global::System.Collections;

namespace Studio.Data.Driver.Courier
{
    #region ACourierDNPRelayType

    public class ACourierDNPRelayType : ARelayType
    {
        /// <summary>
        /// Position of this type in the bridge's type enumeration. Every bridge call for this
        /// type's models and languages takes it as the first index.
        /// </summary>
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
                // Each type owns its model collection from construction. If building it throws,
                // the half-built object disposes itself before the exception propagates.
                m_pModelsCollection = new ACourierDNPRelayModelCollection(this);
            }
            catch (Exception ex)
            {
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

    public class ACourierDNPRelayModel : ARelayModel
    {
        /// <summary>
        /// Position of this model in its parent type's enumeration in the bridge. It can differ
        /// from the model's position in the collection, because models whose names fail to load are
        /// skipped.
        /// </summary>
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
                // Each model gets its own language collection, so its languages are queried from
                // the bridge under this model's indices only.
                m_pLanguagesCollection = new ACourierDNPLangDescCollection(this);
            }
            catch (Exception ex)
            {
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
        /// <summary>
        /// Index of this language within its model, set by the loading collection.
        /// HeaderDescription sends it together with the model and type indices.
        /// </summary>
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

        /// <summary>
        /// Description of the data model of this language, as the bridge gives it.
        /// </summary>
        public override unsafe string HeaderDescription
        {
            get
            {
                // Walks from language to model to type through Parent to collect all three
                // indices. The casts expect DNP classes as parents and throw InvalidCastException
                // for any other class.
                ACourierDNPRelayModel model = (ACourierDNPRelayModel)Parent;
                ACourierDNPRelayType type = (ACourierDNPRelayType)model.Parent;
                sbyte* pStr = null;
                // A nonzero status and a null pointer both yield an empty string rather than an
                // exception. Otherwise the text is read up to its terminating zero byte.
                if (ACourierDNPDll.CourierDnpGetFileDescription(type.Idx, model.Idx, m_iIdx, &pStr) != 0 || pStr == null)
                {
                    return string.Empty;
                }
                return new string(pStr);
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

        public override string DataModelSupplier
        {
            get
            {
                // The result comes from a single static call on the file layer and does not depend
                // on this language's indices.
                string temp = string.Empty;
                return ACourierDNPFile.GetDataModelSupplierName(temp);
            }
        }
    }
    #endregion

    #region ACourierDNPLangDescCollection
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

        protected override unsafe bool LoadCollection()
        {
            // Once a load has succeeded, later calls return at once without touching the bridge.
            if (Loaded)
                return true;
            // Both parents are required because the count and name calls need the type and model
            // indices.
            if (null == Parent || null == Parent.Parent)
                return false;
            // Returning false leaves Loaded unset, so a later call can try again once the bridge
            // is initialized.
            if (!DriverManager.GetInstance().DNPBridgeInitialized)
                return false;
            // The collection is emptied first, so that after the loop it holds only entries read
            // in this pass.
            Clear();
            ACourierDNPRelayModel model = (ACourierDNPRelayModel)Parent;
            ACourierDNPRelayType type = (ACourierDNPRelayType)model.Parent;
            int count = ACourierDNPDll.CourierDnpGetLanguageCount(type.Idx, model.Idx);
            for (int i = 0; i < count; i++)
            {
                sbyte* pStr = null;
                // A language whose name call fails is skipped, but the loop index keeps counting,
                // so ID and Idx stay equal to the bridge index. For example, if index 1 fails, the
                // items hold 0 and 2.
                if (ACourierDNPDll.CourierDnpGetLanguageName(type.Idx, model.Idx, i, &pStr) != 0 || pStr == null)
                    continue;
                ACourierDNPLangDesc item = new ACourierDNPLangDesc(model);
                item.ID = i;
                item.Idx = i;
                item.Name = new string(pStr);
                Add(item);
            }
            Loaded = true;
            return true;
        }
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
        {}

        protected override unsafe bool LoadCollection()
        {
            if (Loaded)
                return true;
            if (null == Parent)
                return false;
            if (!DriverManager.GetInstance().DNPBridgeInitialized)
                return false;
            Clear();
            ACourierDNPRelayType type = (ACourierDNPRelayType)Parent;
            // A count of zero or below skips the loop, leaving the collection empty but still
            // marked as loaded.
            int count = ACourierDNPDll.CourierDnpGetModelCount(type.Idx);
            for (int i = 0; i < count; i++)
            {
                sbyte* pStr = null;
                if (ACourierDNPDll.CourierDnpGetModelName(type.Idx, i, &pStr) != 0 || pStr == null)
                    continue;
                // Building the model with this type as parent also gives it its own, not yet
                // loaded, language collection.
                ACourierDNPRelayModel item = new ACourierDNPRelayModel(type);
                item.Idx = i;
                item.Name = new string(pStr);
                Add(item);
            }
            Loaded = true;
            return true;
        }
    }
    #endregion

    #region ACourierDNPRelayTypeCollection

    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierDNPRelayTypeCollection : ARelayTypeCollection
    {
        protected override unsafe bool LoadCollection()
        {
            if (Loaded)
                return true;
            if (!DriverManager.GetInstance().DNPBridgeInitialized)
                return false;
            Clear();
            // At the top level no parent index exists, so the count and name calls take only the
            // loop index.
            int count = ACourierDNPDll.CourierDnpGetTypeCount();
            for (int i = 0; i < count; i++)
            {
                sbyte* pStr = null;
                if (ACourierDNPDll.CourierDnpGetTypeName(i, &pStr) != 0 || pStr == null)
                    continue;
                ACourierDNPRelayType item = new ACourierDNPRelayType();
                item.Idx = i;
                item.Name = new string(pStr);
                Add(item);
            }
            Loaded = true;
            return true;
        }

        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        /// <summary>
        /// Constant feature number reported for the DNP type list.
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


    public class ACourierDNPRelays
    {
        #region Class Data
        /// <summary>
        /// One type collection is shared by every caller for the lifetime of the process. The
        /// static constructor creates it empty, and Types fills it.
        /// </summary>
        private static readonly ACourierDNPRelayTypeCollection collection;
        #endregion

        static ACourierDNPRelays()
        {
            collection = new ACourierDNPRelayTypeCollection();
        }

        public static ACourierDNPRelayTypeCollection Types
        {
            get
            {
                // Load is requested again on every access until the collection reports itself
                // loaded, so an early access made before the bridge was ready does not block later
                // ones.
                if (!collection.IsLoaded)
                {
                    collection.Load();
                }

                return collection;
            }
        }
    }
}
