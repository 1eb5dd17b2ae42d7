/*
 * Exposes the AModbusErrorList instance returned by GetInstance through the AErrorListWrapper
 * interface. InitErrorList empties that list, and FillErrorList adds nothing. Errors returns that
 * list, or falls back to the base's list when GetInstance yields null.
 */
using System.Diagnostics;
using System.Runtime.ExceptionServices;

namespace Studio.Data.Driver.Modbus
{
    public class AModbusErrorListWrapper : AErrorListWrapper
    {
        public AModbusErrorListWrapper(ErrorListSource eSource)
            : base(eSource)
        { }

        #region Private methods

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool bDisposing)
        {
            if (bDisposing)
            {
                try
                {
                    ReleaseResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }

        }

        private void ReleaseResources()
        {
        }
        #endregion

        public  override void InitErrorList()
        {
            // The list comes from GetInstance, so clearing it affects every holder of that same
            // instance, not only this wrapper.
            AModbusErrorList pErrorList = AModbusErrorList.GetInstance();
            bool bSafetyCheck = (null != pErrorList);
            // The assert fires only in debug builds. In release builds the null check below is
            // what keeps Clear from being called on null.
            System.Diagnostics.Debug.Assert(bSafetyCheck, "ErrorList is null.");

            if (null != pErrorList)
            {
                pErrorList.Clear();
            }
        }


        public override void FillErrorList ()
        {
        }


        public override AErrorList Errors
        {
            get
            {
                AModbusErrorList pErrorList = AModbusErrorList.GetInstance();
                bool bSafetyCheck = (null != pErrorList);
                System.Diagnostics.Debug.Assert(bSafetyCheck, "ErrorList is null.");

                // Falls back to base.Errors when there is no instance.
                if (pErrorList == null)
                    return base.Errors;

                return pErrorList;
            }
        }

    }
}
