/*
 * Base for per-setting detail objects that pull extra data from the native file library by setting
 * id. The logic item list and the index strings are each fetched through an abstract method on
 * first access and then cached. Refresh drops the caches so the next read fetches again. A
 * subclass can keep its index strings across refreshes by overriding
 * IndexStringsCanBeRefreshedAgain.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Base
{
    using IEC103DotNetDriver.Bridge;    
    using Studio.Data.Driver.IEC103DllWrapper.File;
    using System.Collections.ObjectModel;

    internal abstract class Iec103SettingDetails
    {
        private Iec103SettingIdByDotNet mSettingId;
        private ReadOnlyCollection<string> mLazyIndexStrings;
        private LogicItemList mLazyLogicItemList;

        protected abstract LogicItemList GetLogicItemList();
        protected abstract ReadOnlyCollection<string> GetIndexStrings();

        /// <summary>
        /// A getter that returns null is not cached, so every read calls GetLogicItemList again
        /// until it returns a non-null list. The same holds for LazyIndexStrings.
        /// </summary>
        public LogicItemList LazyLogicItemList
        {
            get
            {
                if (null == mLazyLogicItemList)
                {
                    mLazyLogicItemList = this.GetLogicItemList();
                }
                return mLazyLogicItemList;
            }
        }
        public ReadOnlyCollection<string> LazyIndexStrings
        {
            get
            {
                if (null == mLazyIndexStrings)
                {
                    mLazyIndexStrings = this.GetIndexStrings();
                }
                return mLazyIndexStrings;
            }
        }

        protected Iec103SettingIdByDotNet SettingId
        {
            get { return mSettingId; }
        }

        protected Iec103SettingDetails(Iec103SettingIdByDotNet settingId)
        {
            this.mSettingId = settingId;
            this.mLazyLogicItemList = null;
        }

        /// <summary>
        /// Builds one LogicItem per row from 0 to count - 1, numbered by its row index. The texts
        /// are copied from the row's character arrays and visibility is any value other than
        /// IEC103_FALSE. count must not exceed itemTab's length.
        /// </summary>
        protected LogicItemList NativeItem_To_LogicItemsList(int count, DPConfigSelectTabItem[] itemTab)
        {
            LogicItem dNPItem = null;
            LogicItemList objModulIec103Setting = new LogicItemList();
            for (int index = 0; index < count; ++index)
            {
                dNPItem = new LogicItem(index, new string(itemTab[index].MPAGrpText),
                                        itemTab[index].visible == Iec103Bool_t.IEC103_FALSE ? false : true,
                                        new string(itemTab[index].FktGrpText),
                                        new string(itemTab[index].DescrText));
                objModulIec103Setting.Add(dNPItem);
            }
            return objModulIec103Setting;
        }

        /// <summary>
        /// vbInstance is not used here; subclasses read it before calling this.
        /// </summary>
        public virtual void Refresh(object vbInstance)
        {
            this.mLazyLogicItemList = null;
            if (this.IndexStringsCanBeRefreshedAgain)
                this.mLazyIndexStrings = null;
        }

        /// <summary>
        /// When false, Refresh keeps the cached index strings and they are fetched only once per
        /// object.
        /// </summary>
        protected virtual bool IndexStringsCanBeRefreshedAgain
        {
            get
            {
                return true;
            }
        }
    }
}
