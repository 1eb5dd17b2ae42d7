/*
 * Asks one relay, through a courier instance, whether it supports the CCT domain, and turns that
 * into a blocking check. Execute queues a domain-supported block-transfer request whose Response
 * handler is Courier_OperationCallBack, then waits on the instance's auto-reset event. The
 * callback stores the answer in IsCompatiable and sets the event. Once released, Execute throws if
 * Err holds text; otherwise the caller reads IsCompatiable.
 */
using CommunicationsLib;
using System;
using System.Threading;
using c32cs_net_wrapper;

namespace Studio.Tools.CCT.Communication
{
    class CompatiableDevice
    {
        #region Feilds 
        private cCourierInstance mCourierInstance;
        private int mRelayAddress;
        /// <summary>
        /// Each instance has its own auto-reset event, so only its own reply ends its check.
        /// </summary>
        private EventWaitHandle mWait = new EventWaitHandle(false, EventResetMode.AutoReset);
        #endregion


        #region Properties
        protected cCourierInstance CourierInstance
        {
            get { return mCourierInstance; }
        }

        protected int RelayAddress
        {
             get { return mRelayAddress; }
        }
        private bool mIsCompatiable;
        public bool IsCompatiable
        {
            get { return mIsCompatiable; }
            protected set { mIsCompatiable = value; }
        }
        
        protected EventWaitHandle Wait
        {
            get { return mWait; }
        }
        
        private string mErr = String.Empty;
        public string Err
        {
            get { return mErr; }
            protected set { mErr = value; }
        }

        #endregion

        #region Constructor
        /// <summary>
        /// The relay address is kept as an int and only turned into a byte when the request is
        /// built, so a value above 255 fails there with an OverflowException rather than here.
        /// </summary>
        public CompatiableDevice(cCourierInstance courierInstance, int relayAddress)
        {
            if (courierInstance == null)
                throw new NullReferenceException("CourierInstance parameter not initialized.");

            mCourierInstance = courierInstance;
            mRelayAddress = relayAddress;
        }
        #endregion

        #region functions
        internal void Execute()
        {
            if (CourierInstance != null)
            {
                Check_compatibility_Courier();
            }
            else
            {
                IsCompatiable = false;
                return;
            }

            // The wait has no timeout, so Execute returns only after Courier_OperationCallBack has
            // run for this instance's request.
            Wait.WaitOne();

            if (!String.IsNullOrEmpty(Err))
                throw new Exception(Err);
        }

        private void Check_compatibility_Courier()
        {
            // The handler is attached before Add_request so that a reply arriving straight after
            // queuing still reaches this instance; the domain asked about is 6, the same value
            // UpcCommunication reports as its DomainValue.
            var readCell = new c32cs_Block_transfer_domain_supported("CompatiableDomainTest", Convert.ToByte(RelayAddress), UpcCommunication.DOMAIN_CCT_VALUE);
            ((c32cs_net_wrapper.c32cs.Ic32cs_Request)readCell).Response += Courier_OperationCallBack; 
            object request = readCell;
            CourierInstance.Courier.Add_request(ref request);
        }

        private void Courier_OperationCallBack(object owner, c32cs_data data, bool result)
        {
            // Starting from false means a failed request leaves the device marked not compatible;
            // only a successful reply's data decides the value.
            IsCompatiable = false;
            if (result)
            {
                IsCompatiable = Convert.ToBoolean(data.Data);
            }
            
            Wait.Set();
        }
        #endregion
    }
}
