/*
 * Builds the Courier relay catalogue from the settings bridge as a list of relay types, each
 * type's models and each model's languages, read only while DriverManager reports the Courier
 * bridge initialized. Types are identified to the bridge by name, models by the index stored in
 * ID, and languages by the model ID plus their own index. Model and type names are copied out of
 * buffers allocated with CourierMemAlloc and freed right after the managed string is made. Each
 * collection has a virtual IsIntInit check and a virtual factory, so subclasses can change the
 * readiness test or the item class.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
    public class ACourierRelayModel : ARelayModel
    {
		/// <summary>
		/// Index of the model in the bridge's model list for its type. The language collection
		/// passes it to the bridge as the file id.
		/// </summary>
		protected int m_nID;

		#region Lifecycle
        public ACourierRelayModel(ARelayType pParent)
            : base(pParent)
        {
            try
            {
                // If creating the language collection throws, the model disposes itself through
                // the base class and rethrows.
                m_pLanguagesCollection = new ACourierLangDescCollection(this);
            }
            catch (Exception ex)
            {
                base.Dispose(true);
                throw;
            }
        }
		#endregion
		
        public int ID
        {
            get { return m_nID; }
            set { m_nID = value; }
        }

    }

    public class ACourierRelayType : ARelayType
    {
        public ACourierRelayType()
            : base()
        {
            try
            {
                m_pModelsCollection = new ACourierRelayModelCollection(this);
            }
            catch (Exception ex)
            {
                Dispose(true);
                throw;
            }
        }

        public override int ProtocolType
        {
            get { return 1; }
        }
    }

    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierLangDescCollection : ALangDescCollection
    {
       
        public ACourierLangDescCollection(ACourierRelayModel pParent) : base(pParent) {}

        protected override unsafe bool LoadCollection()
        {
            if (Loaded)
                return true;
            if (null == Parent)
                return false;
            if (null == Parent.Parent)
                return false;
            // The readiness check is virtual, so a subclass can tie loading to a different
            // condition.
            if (!IsIntInit())
                return false;

            Debug.WriteLine("ACourierLangDescCollection::LoadCollection(): reading DeviceLanguagesCount");
            Clear();

			// The type is identified by its name, converted to an unmanaged string. It is freed
			// right after the count call, the only call here that takes it.
			IntPtr dev = StringUtils.CreateFromString(((ACourierRelayType)Parent.Parent).Name);
			Int32 file_id = ((ACourierRelayModel)Parent).ID;
            int languages_count = ACourierFileDll.CFWGetDeviceLanguagesCount(dev, file_id, CFWFileType.cftBinary);
			StringUtils.Free(dev);
            Debug.WriteLine("ACourierLangDescCollection::LoadCollection(): DeviceLanguagesCount: " + languages_count);


			Debug.WriteLine("ACourierLangDescCollection::LoadCollection(): reading DeviceLanguageNames");
        	// Language names are requested by model id and index only. Each item loads its own
        	// data before it is added.
        	for (int i=0; i<languages_count; i++)
        	{
				Debug.Assert(Parent!=null);
                ACourierLangDesc item = CreateLangDesc();
        		item.ID = i;
        		item.Name = new string(ACourierFileDll.CFWGetDeviceLanguageName(file_id, i,CFWFileType.cftBinary));
        		item.Load();
                // A failing Add is only written to debug output, and the loop moves on, so one bad
                // entry does not stop the remaining languages from loading.
                try
                {
                    Add(item);
                }
                catch (Exception ex)
                {
                    Debug.WriteLine("ACourierLangDescCollection::LoadCollection(): Add() - " + ex);
                }
        	}
        	
	        Debug.WriteLine("ACourierLangDescCollection::LoadCollection(): completed");
			
            // Loaded is set even when some Add calls failed, so those entries are not retried.
            Loaded = true;
            return true;
        }

        protected virtual bool IsIntInit()
        {
            bool res = DriverManager.GetInstance().CourierBridgeInitialized;
            if (!res)
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierLangDescCollection::IsIntInit(): " +
                          "CourierBridge library is not initialized.");
            return res;
        }

        /// <summary>
        /// Factory for language items. Override it to supply a subclass of ACourierLangDesc.
        /// </summary>
        protected virtual ACourierLangDesc CreateLangDesc()
        {
            return new ACourierLangDesc(Parent);
        }
    }

    #region ACourierRelayModelCollection

    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierRelayModelCollection : ARelayModelCollection
    {
        public ACourierRelayModelCollection(ACourierRelayType pParent)
			:base(pParent)
		{}

        /// <summary>
        /// Reads the models of the parent relay type from the settings bridge; a model's ID is
        /// its index there.
        /// </summary>
        protected override unsafe bool LoadCollection()
        {
            if (Loaded)
                return true;
            if (null == Parent)
                return false;
            if (!IsIntInit())
                return false;
            Clear();
            // The parent type's name is converted for the count call and freed immediately after
            // it.
            char* pType = ACourierFileDll.StringToWchar(Parent.Name);
            int count = ACourierFileDll.CFWGetDeviceModelsCount(pType, CFWFileType.cftBinary);
            ACourierFileDll.FreeWchar(pType);
            for (int i = 0; i < count; i++)
            {
                int nLength = ACourierFileDll.CFWGetDeviceModelNameLength(i, CFWFileType.cftBinary);
                // The buffer holds the reported length plus one char for the terminator, with a
                // negative length treated as zero. A length of 5 gives 6 chars, or 12 bytes.
                char* pName = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)System.Math.Max(nLength, 0) + 1));
                // Terminating the buffer first means that a bridge which writes nothing still
                // leaves a valid empty string.
                pName[0] = '\0';
                ACourierFileDll.CFWGetDeviceModelName(pName, i, CFWFileType.cftBinary);
                ACourierRelayModel item = CreateRelayModel();
                item.ID = i;
                item.Name = new string(pName);
                // The buffer is freed once the managed string holds its own copy, before the item
                // is added.
                ACourierDll.CourierMemFree(pName);
                Add(item);
            }
            Loaded = true;
            return true;
        }

        protected virtual bool IsIntInit()
        {
            bool res = DriverManager.GetInstance().CourierBridgeInitialized;
            if (!res)
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierRelayModelCollection::IsIntInit(): " +
                          "CourierBridge library is not initialized.");
            return res;
        }

        /// <summary>
        /// Factory for model items, called once per bridge index. A subclass can return a derived
        /// model type here.
        /// </summary>
        protected virtual ACourierRelayModel CreateRelayModel()
        {
            return new ACourierRelayModel(Parent);
        }
    }

    #endregion

    [global::System.Reflection.DefaultMember("Item")]
    public class ACourierRelayTypeCollection : ARelayTypeCollection
    {
        public override int FeatureId
        {
            get
            {
                // Constant feature number reported for the Courier type list.
                return 1;
            }
        }
        protected virtual bool IsIntInit()
        {
            bool res = DriverManager.GetInstance().CourierBridgeInitialized;
            if (!res)
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierRelayTypeCollection::IsIntInit(): " +
                          "CourierBridge library is not initialized.");
            return res;
        }

        /// <summary>
        /// Override point for subclasses that need a different relay type.
        /// </summary>
        /// <summary>
        /// Reads the relay types the settings bridge knows.
        /// </summary>
        protected override unsafe bool LoadCollection()
        {
            if (Loaded)
                return true;
            if (!IsIntInit())
                return false;
            Clear();
            int count = ACourierFileDll.CFWGetDeviceTypesCount(CFWFileType.cftBinary);
            for (int i = 0; i < count; i++)
            {
                // nSize includes the terminator and is passed to the bridge as the buffer
                // capacity. A reported length of -1 gives 1, room for the terminator only.
                int nSize = System.Math.Max(ACourierFileDll.CFWGetDeviceTypeNameLength(i, CFWFileType.cftBinary), 0) + 1;
                char* pName = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * (uint)nSize);
                pName[0] = '\0';
                ACourierFileDll.CFWGetDeviceTypeName(pName, nSize, i, CFWFileType.cftBinary);
                // Types receive only a Name, which the model collection later sends to the bridge
                // to identify the type.
                ACourierRelayType item = CreateRelayType();
                item.Name = new string(pName);
                ACourierDll.CourierMemFree(pName);
                Add(item);
            }
            Loaded = true;
            return true;
        }

        /// <summary>
        /// Factory for relay types, used once per bridge index by LoadCollection.
        /// </summary>
        protected virtual ACourierRelayType CreateRelayType()
        {
            return new ACourierRelayType();
        }
    }
}
