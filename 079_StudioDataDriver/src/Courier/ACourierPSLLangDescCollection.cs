/*
 * Fills a relay model's language list from the PSL bridge the first time it is used. It needs both
 * a parent model and a grandparent relay type, and it passes the type's name and the model's ID to
 * get the language count. Each index from 0 to count minus one becomes an ACourierPSLLangDesc
 * whose name comes from the bridge and whose description is loaded at once. After a successful
 * load, the Loaded flag makes later calls return true without asking the bridge again.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;
    using System;
    using System.Diagnostics;
    using System.Reflection;
    using System.Runtime.InteropServices;

    [DefaultMember("Item")]
    public class ACourierPSLLangDescCollection : ALangDescCollection
    {
        public ACourierPSLLangDescCollection(ACourierPSLRelayModel pParent) : base(pParent)
        {
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected override unsafe bool LoadCollection()
        {
            if (base.Loaded)
            {
                return true;
            }
            if ((object) base.Parent == null)
            {
                return false;
            }
            if ((object) base.Parent.Parent == null)
            {
                return false;
            }
            // When the bridge is not initialized this returns false and leaves Loaded unset, so a
            // later call will try again.
            if (!DriverManager.GetInstance().PSLBridgeInitialized)
            {
                System.Diagnostics.Debug.WriteLine("Studio::Data::Driver::Courier::ACourierPSLLangDescCollection::LoadCollection(): CourierPSLBridge library is not initialized.");
                System.Diagnostics.Debug.Unindent();
                System.Diagnostics.Debug.Write(DateTime.Now.ToLongTimeString());
                System.Diagnostics.Debug.WriteLine(" Studio::Data::Driver::Courier::ACourierPSLLangDescCollection::LoadCollection() end.");
                System.Diagnostics.Debug.Flush();
                return false;
            }
            // Existing items are dropped first, so a reload does not append duplicates.
            base.Clear();
            int id = ((ACourierPSLRelayModel) base.Parent).ID;
            char* buffer = Module1._Wcs(base.Parent.Parent.Name);
            int langCount = ACourierPSLDll.CFWGetDeviceLanguagesCount(buffer, id, CFWFileType.CFW_MDB_DATAMODEL_FILE);
            Module1._FreeWcs((void*) buffer);
            // A negative count is a bridge error code, which is translated with CFWGetErrorText
            // for the debug output, and the collection stays unloaded. A count of zero gives an
            // empty collection that is marked as loaded.
            if (langCount < 0)
            {
                System.Diagnostics.Debug.WriteLine("ACourierPSLLangDescCollection::LoadCollection(): CFWModelLanguagesCount() failed: " + langCount);
                char* numPtr = ACourierPSLDll.CFWGetErrorText(langCount);
                System.Diagnostics.Debug.WriteLine(new string(numPtr));
                Module1._FreeWcs((void*) numPtr);
                return false;
            }
            for (int i = 0; i < langCount; i++)
            {
                bool flag;
                if ((object) base.Parent == null)
                {
                    flag = false;
                }
                else
                {
                    flag = true;
                }
                Debug.Assert(flag);
                ACourierPSLLangDesc item = new ACourierPSLLangDesc(base.Parent) {
                    ID = i,
                    Name = new string(ACourierPSLDll.CFWGetDeviceLanguageName(id, i, CFWFileType.CFW_MDB_DATAMODEL_FILE))
                };
                // Load fetches the header description right away, so each language costs one more
                // bridge call.
                item.Load();
                int num3 = i;
                System.Diagnostics.Debug.WriteLine(num3.ToString() + ": " + item.Name);
                // A failing Add is logged and skipped, so the collection can hold fewer than
                // langCount items and still be marked as loaded.
                try
                {
                    base.Add(item);
                }
                catch (Exception exception)
                {
                    System.Diagnostics.Debug.WriteLine("ALangDescCollection::LoadCollection(): Add() - " + exception.ToString());
                }
            }
            base.Loaded = true;
            return true;
        }
    }
}
