/*
 * Fills a model's language list from the bridge on first use. It reads languages by index until
 * the bridge returns an empty name.
 */
using Studio.Data.Driver.File;
using Studio.Data.Driver.Modbus;
using System.Reflection;

namespace Studio.Data.Driver.File.Modbus
{
    [DefaultMember("Item")]
    public class AModbusLangDescCollection : ALangDescCollection
    {
        /// <summary>
        /// The class constructor.
        /// </summary>
        /// <param name="pParent">A pointer to the parent model object.</param>
        public AModbusLangDescCollection(AModbusRelayModel pParent)
            : base(pParent)
        {
        }

        #region Protected methods

        /// <summary>
        /// Reads the languages of the parent model from the bridge, after loading its libraries.
        /// </summary>
        protected override unsafe bool LoadCollection()
        {
            // Once loaded, later calls return true without going to the bridge. Loaded is set only
            // at the end of a successful load, so a failed attempt is retried on the next call.
            if (Loaded)
                return true;
            // Needs both the parent and the grandparent, because their names select the languages.
            if (null == Parent || null == Parent.Parent || !DriverManager.GetInstance().ModbusBridgeInitialized)
                return false;
            Clear();
            AModbusDll.ModbusLoadLibraries(null);
            // Both ANSI buffers are freed right after the load call, before its result is checked.
            sbyte* pDevName = Module1.ToAnsiString(Parent.Parent.Name);
            sbyte* pModName = Module1.ToAnsiString(Parent.Name);
            int iRet = AModbusDll.ModbusEquipmentLanguagesLoad(pDevName, pModName);
            Module1.FreeAnsiString(pDevName);
            Module1.FreeAnsiString(pModName);
            // Any nonzero result is a failure. The collection stays empty because it was cleared
            // above.
            if (0 != iRet)
                return false;
            // Loops until the bridge returns an empty name. With three languages, indexes 0, 1 and
            // 2 become items with IDs 0, 1 and 2, and index 3 ends the loop.
            for (int i = 0; ; i++)
            {
                string name = new string(AModbusDll.ModbusEquipmentLanguagesGet(i));
                if (string.IsNullOrEmpty(name))
                    break;
                AModbusLangDesc item = new AModbusLangDesc(Parent);
                item.ID = i;
                item.Name = name;
                Add(item);
            }
            Loaded = true;
            return true;
        }

        /// <summary>
        /// Resets IsLoaded after the base has removed the items.
        /// </summary>
        protected override void ClearItems()
        {
            base.ClearItems();

            // Set the load status:
            IsLoaded = false;
        }

        #endregion
    }
}
