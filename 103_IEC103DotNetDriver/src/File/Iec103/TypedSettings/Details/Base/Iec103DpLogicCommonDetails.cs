/*
 * Base for the logic-type detail classes. On top of the base caches it adds two more lazy caches,
 * the native item table and the list of logic terms. Subclasses fill them through GetItemTab and
 * GetVbsLogicItemList. Refresh clears all caches, so the next property read queries the native
 * layer again.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Base
{
    using IEC103DotNetDriver.Bridge;
    using Studio.Data.Driver.IEC103DllWrapper.File;

    internal abstract class Iec103DpLogicCommonDetails : Iec103SettingDetails
    {
        /// <summary>
        /// Both fields are null until first read and are set back to null by Refresh.
        /// </summary>
        private LogicItemList mLazyVbsLogicItemList;
        private DPConfigSelectTabItem[] mLazyItemTab;

        protected abstract DPConfigSelectTabItem[] GetItemTab();
        protected abstract LogicItemList GetVbsLogicItemList();

        protected Iec103DpLogicCommonDetails(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
        }

        /// <summary>
        /// The base call runs first, so the base caches are cleared as well as these two.
        /// </summary>
        public override void Refresh(object vbInstance)
        {
            base.Refresh(vbInstance);
            mLazyVbsLogicItemList = null;
            mLazyItemTab = null;
        }

        public virtual DPConfigSelectTabItem[] LazyItemTab
        {
            get
            {
                if (null == mLazyItemTab)
                {
                    mLazyItemTab = this.GetItemTab();
                }
                return mLazyItemTab;
            }
        }

        public virtual LogicItemList LazyVbsLogicItemList
        {
            get
            {
                if (null == mLazyVbsLogicItemList)
                {
                    mLazyVbsLogicItemList = this.GetVbsLogicItemList();
                }
                return mLazyVbsLogicItemList;
            }
        }

        /// <summary>
        /// Any native value other than IEC103_FALSE counts as true.
        /// </summary>
        protected bool NativeToBool(Iec103Bool_t value)
        {
            if (Iec103Bool_t.IEC103_FALSE == value)
                return false;
            return true;
        }
    }
}
