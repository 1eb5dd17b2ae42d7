/*
 * Mirrors the MTE bridge's catalogue as relay types, their models and each model's languages. It
 * follows the same pattern as the DNP classes, but reads through ACourierMTEDll and checks
 * DriverManager's MTE flag. Each collection fills itself from a count and a per-index name. Each
 * new item stores its bridge index in Idx, and deeper calls send the parent chain's indices back.
 * Unlike the DNP file, no static holder is present, so whoever owns an
 * ACourierMTERelayTypeCollection triggers its loading.
 */
using System;
using Studio.Data.Driver.File;
using global::System.Collections.ObjectModel;
using global::System.Collections;

namespace Studio.Data.Driver.Courier
{
    #region ACourierMTERelayType

    public class ACourierMTERelayType : ARelayType
    {
        /// <summary>
        /// Index of this type in the MTE bridge's type list. Model and language queries below it
        /// pass this value first.
        /// </summary>
        private Int32 m_iIdx;

        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        #region Lifecycle

        public ACourierMTERelayType()
            : base()
        {
            try
            {
                // The model collection is created with the type. A failure there disposes the
                // partial object and rethrows the original exception.
                m_pModelsCollection = new ACourierMTERelayModelCollection(this);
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
            // Fixed value, the same for every MTE relay type.
            get { return 1; }
        }

    }

    #endregion

    #region ACourierMTERelayModel

    public class ACourierMTERelayModel : ARelayModel
    {
        #region Error and Lifecycle

        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        /// <summary>
        /// Bridge index of the model within its type. It is kept separately from the collection
        /// position, since skipped names leave gaps.
        /// </summary>
        private Int32 m_iIdx;

        public ACourierMTERelayModel(ARelayType pParent)
            : base(pParent)
        {
            try
            {
                // Each model builds its own language collection, which reads languages under this
                // model's and its type's indices.
                m_pLanguagesCollection = new ACourierMTELangDescCollection(this);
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

    #region ACourierMTELangDesc

    public class ACourierMTELangDesc : ALangDesc
    {
        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        /// <summary>
        /// Language index within its model. HeaderDescription passes it as the third index to
        /// CourierMTEGetComment.
        /// </summary>
        private Int32 m_iIdx;

        #region Lifecycle

        public ACourierMTELangDesc(ARelayModel pParent)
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
                // The casts assume MTE parents and throw InvalidCastException for any other relay
                // model or type class.
                ACourierMTERelayModel model = (ACourierMTERelayModel)Parent;
                ACourierMTERelayType type = (ACourierMTERelayType)model.Parent;
                sbyte* pStr = null;
                // The header text is the comment the bridge reports for this language. A nonzero
                // status or null pointer gives an empty string instead of an error.
                if (ACourierMTEDll.CourierMTEGetComment(type.Idx, model.Idx, m_iIdx, &pStr) != 0 || pStr == null)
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
                // MTE languages report no supplier; the property always yields an empty string.
                return string.Empty;
            }
        }
    }
    #endregion

    #region ACourierMTELangDescCollection
    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierMTELangDescCollection : ALangDescCollection
    {
        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        public ACourierMTELangDescCollection(ACourierMTERelayModel pParent)
            : base(pParent)
        {}

        protected override unsafe bool LoadCollection()
        {
            // A completed load is reused, so repeated calls make no further bridge requests.
            if (Loaded)
                return true;
            // Without both parents the type and model indices needed by the bridge are
            // unavailable.
            if (null == Parent || null == Parent.Parent)
                return false;
            // Failing here keeps Loaded false, so the collection can be loaded later, once the MTE
            // bridge is initialized.
            if (!DriverManager.GetInstance().MTEBridgeInitialized)
                return false;
            Clear();
            ACourierMTERelayModel model = (ACourierMTERelayModel)Parent;
            ACourierMTERelayType type = (ACourierMTERelayType)model.Parent;
            // A count of zero or less skips the loop, and the collection ends empty yet marked as
            // loaded.
            int count = ACourierMTEDll.CourierMTEGetLanguageCount(type.Idx, model.Idx);
            for (int i = 0; i < count; i++)
            {
                sbyte* pStr = null;
                // On a failed name lookup the index is skipped rather than reused, keeping ID and
                // Idx equal to the bridge index. For example, a failure at 0 leaves the first item
                // with Idx 1.
                if (ACourierMTEDll.CourierMTEGetLanguageName(type.Idx, model.Idx, i, &pStr) != 0 || pStr == null)
                    continue;
                ACourierMTELangDesc item = new ACourierMTELangDesc(model);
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

    #region ACourierMTERelayModelCollection

    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierMTERelayModelCollection : ARelayModelCollection
    {
        public enum Error
        {
            OK,
            LibraryNotInitialized
        }

        public ACourierMTERelayModelCollection(ACourierMTERelayType pParent)
            : base(pParent)
        {}

        protected override unsafe bool LoadCollection()
        {
            if (Loaded)
                return true;
            // The parent type's Idx is required for both the count and the name calls.
            if (null == Parent)
                return false;
            if (!DriverManager.GetInstance().MTEBridgeInitialized)
                return false;
            Clear();
            ACourierMTERelayType type = (ACourierMTERelayType)Parent;
            int count = ACourierMTEDll.CourierMTEGetModelCount(type.Idx);
            for (int i = 0; i < count; i++)
            {
                sbyte* pStr = null;
                if (ACourierMTEDll.CourierMTEGetModelName(type.Idx, i, &pStr) != 0 || pStr == null)
                    continue;
                // Constructing the model also creates its own language collection, which stays
                // unloaded until asked.
                ACourierMTERelayModel item = new ACourierMTERelayModel(type);
                item.Idx = i;
                item.Name = new string(pStr);
                Add(item);
            }
            Loaded = true;
            return true;
        }
    }

    #endregion

    #region ACourierMTERelayTypeCollection

    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierMTERelayTypeCollection : ARelayTypeCollection
    {
        protected override unsafe bool LoadCollection()
        {
            if (Loaded)
                return true;
            // Returning false without setting Loaded leaves room for a later retry.
            if (!DriverManager.GetInstance().MTEBridgeInitialized)
                return false;
            Clear();
            // The top-level query needs no parent index; each type found keeps its loop index in
            // Idx.
            int count = ACourierMTEDll.CourierMTEGetTypeCount();
            for (int i = 0; i < count; i++)
            {
                sbyte* pStr = null;
                if (ACourierMTEDll.CourierMTEGetTypeName(i, &pStr) != 0 || pStr == null)
                    continue;
                ACourierMTERelayType item = new ACourierMTERelayType();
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

        public override int FeatureId
        {
            get
            {
                // Constant feature number reported for the MTE type list.
                return 5;
            }
        }
    }
    #endregion
}
