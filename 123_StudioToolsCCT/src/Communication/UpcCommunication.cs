/*
 * Drives Courier reads and writes to one device on top of CommsOperationAsIEDTool, queuing c32cs
 * requests on C32CsInstance. Cell reads, cell changes and the domain-support check pass through
 * CallRequest, which queues a request and blocks on a one-slot semaphore until request_Response
 * stores OperationResult and releases it. Because those calls share that semaphore and result,
 * they run one after another. Initialise reads cell 0xBF06, whose value later serves as a base
 * added to relative cell addresses. The cyber-security and device-info reads run as asynchronous
 * chains instead: each reply handler queues the next read and signals WaitOnTransferResults when
 * its chain ends.
 */
using System;
using CommunicationsLib;
using System.Windows.Forms;
using c32cs_net_wrapper;
using System.Threading;

namespace Studio.Tools.CCT.Communication
{
    class UpcCommunication : CommsOperationAsIEDTool
    {
        #region Constants
        /// <summary>
        /// These names travel with each request and come back as its Name, which
        /// ProcessResponseResults switches on to decide whether a reply needs decoding.
        /// </summary>
        public const string CHANGING_CELL_PROCEDURE_NAME = "Changing cell";
        public const string READING_CELL_PROCEDURE_NAME = "Reading cell";
        public const string DOMAIN_SUPPORT_PROCEDURE_NAME = "Domain support";

        /// <summary>
        /// Read directly during Initialise; its value becomes the base that
        /// ConverAddressToDirectOne adds to relative addresses.
        /// </summary>
        public const ushort BF06_CELL_ADDRESS = 0xBF06;
        /// <summary>
        /// Read in Try_CyberCell_Courier as an absolute address, without the BF06 base.
        /// </summary>
        public const ushort CYBER_CELL_ADDRESS = 0xDF;

        /// <summary>
        /// These are relative addresses: with ReferenceByBF06 set and a BF06 value of 0x2000,
        /// DOMAIN_ADDRESS becomes cell 0x2004 and VERSION_ADDRESS becomes 0x200C.
        /// </summary>
        public const ushort DOMAIN_ADDRESS = 0x04;
        public const ushort SUBDOMAIN_ADDRESS = 0x08;
        public const ushort VERSION_ADDRESS = 0x0C;
        public const ushort REFERENCE_ADDRESS = 0x18;

        /// <summary>
        /// request_Response compares a failed reply's response code with this value to report
        /// NO_PASSWORD_E1 instead of FAILED.
        /// </summary>
        public const Int32 ERR_NO_PASSWORD = 0x611;
        #endregion

        #region Fields
        private Semaphore mSemaphore;
        private ushort mBF06CellValue;
        #endregion

        public UpcCommunication(Form OwnerForm, cCommsOperation.PRODUCT_TYPE ProductType)
            : base(OwnerForm, ProductType)
        {
            // Starting at zero with a maximum of one makes each WaitOne in CallRequest block until
            // request_Response releases the slot for that reply.
            mSemaphore = new Semaphore(0, 1);
        }

        #region Overrides
        /// <summary>
        /// The BF06 read runs only after the base initialisation succeeds, and its outcome doesn't
        /// change the returned m_InitOK.
        /// </summary>
        public override bool Initialise()
        {
            if (base.Initialise())
            {
                ReadBF06Cell();
            }

            return (m_InitOK);
        }

        #endregion

        #region Properties
        private Semaphore Semaphore
        {
            get { return (mSemaphore); }
        }

        /// <summary>
        /// Convert.ToByte throws an OverflowException when the address doesn't fit in 0 to 255, and
        /// every request built in this class takes its address from here.
        /// </summary>
        public Byte IEDAddressAsByte
        {
            get { return (Convert.ToByte(m_IEDAddress)); }
        }
        #endregion

        #region Read
        private string mReadValue = String.Empty;
        public string ReadValue
        {
            get { return mReadValue; }
            private set { mReadValue = value; }
        }

        /// <summary>
        /// ReadValue is only overwritten when a read reply is decoded, so clearing it lets a caller
        /// tell a later failed read from an earlier value.
        /// </summary>
        public void ReadValue_ResetToDefault()
        {
            mReadValue = String.Empty;
        }

        private void ReadBF06Cell()
        {
            // On the first call mBF06CellValue is still 0, so the base added inside ReadCellValue
            // is zero and cell 0xBF06 itself is read.
            bool readOk = ReadCellValue(BF06_CELL_ADDRESS);

            try
            {
                // A failed read, or text that doesn't parse as a 16-bit number, leaves the base at
                // 0, so relative addresses are then used unchanged.
                mBF06CellValue = readOk ? Convert.ToUInt16(ReadValue) : (ushort)0;

            }
            catch (Exception e)
            {
                mBF06CellValue = 0;
            }
        }

        private bool mReferenceByBF06 = true;
        /// <summary>
        /// True by default; when cleared, ConverAddressToDirectOne passes addresses through as they
        /// are.
        /// </summary>
        public bool ReferenceByBF06
        {
            get { return mReferenceByBF06; }
            set { mReferenceByBF06 = value; }
        }

        /// <summary>
        /// Adds the BF06 base to a relative address, e.g. base 0x2000 plus 0x08 gives 0x2008. A sum
        /// above 0xFFFF makes Convert.ToUInt16 throw, which ReadCellValue turns into false and
        /// ChangeCellValue_Base turns into FAILED.
        /// </summary>
        private ushort ConverAddressToDirectOne(ushort relativeAddress)
        {
            if (ReferenceByBF06)
            {
                return Convert.ToUInt16(mBF06CellValue + relativeAddress);
            }

            return relativeAddress;
        }
        #endregion

        #region Domain
        /// <summary>
        /// Fixed at 6, the same value as DOMAIN_CCT_VALUE, which CompatiableDevice sends in its
        /// domain check and CheckDomainSupport sends here.
        /// </summary>
        public override int DomainValue
        {
            get { return 6; }
        }

        public const int DOMAIN_CCT_VALUE = 6;

        /// <summary>
        /// DomainValue is an int, so the int overload writes it with Courier type 0x50 and length
        /// 1, the digit count of 6.
        /// </summary>
        public eResponseCode ChangeDomainRecordValue()
        {
            return ChangeCellValue(DOMAIN_ADDRESS, DomainValue);
        }
        #endregion

        #region Sub Domain
        public const int SUBDOMAIN_DEFAULT_VALUE = 0;
        private int mSubDomain = 0;
        public override int SubDomainValue
        {
            get { return (mSubDomain); }
            // Values outside 0 to 3 fall back to 0 rather than being clamped, so 5 is stored as 0,
            // not 3.
            set
            {
                if (value >= 0 && value <= 3)
                {
                    mSubDomain = value;
                }
                else
                {
                    mSubDomain = 0;
                }
            }
        }

        /// <summary>
        /// Uses the int overload as well, so a sub-domain of 2 is sent as type 0x50 with length 1.
        /// </summary>
        public eResponseCode ChangeSubDomainRecordValue()
        {
            return (ChangeCellValue(SUBDOMAIN_ADDRESS, SubDomainValue));
        }
        #endregion

        #region Overrides

        protected override void Try_CyberCell_Courier()
        {
            // Starts the cyber-security chain; device_Response handles this reply and queues the
            // follow-up reads.
            Object CyberCellRequest = new c32cs_std_read_cell("Read Cyber Cell Value", IEDAddressAsByte, CYBER_CELL_ADDRESS);
            ((c32cs.Ic32cs_Request)CyberCellRequest).Response += device_Response;
            C32CsInstance.Add_request(ref CyberCellRequest);
        }

        /// <summary>
        /// Advances the cyber-security chain by request name. The version reply may queue the
        /// users-count read, the count reply queues the first name read, and each name reply queues
        /// the next until done. A failed reply marks CyberCellExists false and signals
        /// WaitOnTransferResults, as do an owner that isn't a request and an unrecognised name.
        /// </summary>
        void device_Response(object pOwner, c32cs_net_wrapper.c32cs_data pData, bool pResult)
        {

            c32cs.Ic32cs_Request objResponse = pOwner as c32cs.Ic32cs_Request;
            if (objResponse != null)
            {
                if (pResult)
                {
                    CyberCellExists = true;
                    Int32 decodedData = -1;
                    switch (objResponse.Name.ToString())
                    {
                        case "Read Cyber Cell Value":
                            decodedData = -1;
                            decodedData = DecodeRecivedIntegerValue(objResponse);
                            CSVersion = decodedData;

                            // Versions above 1 continue with the users-count read at 0xF2; 0, 1,
                            // or the -1 returned for a reply that isn't a cell read, end the chain
                            // here.
                            if (decodedData > 1)
                            {
                                m_CSP40Rejuvenation = true;

                                Object CyberCellRequest = new c32cs_std_read_cell("Read Users Count", IEDAddressAsByte, 0xF2);
                                ((c32cs.Ic32cs_Request)CyberCellRequest).Response += device_Response;
                                C32CsInstance.Add_request(ref CyberCellRequest);

                                // From version 3 the 0xF4 read is also queued, but its handler
                                // sets no event, so the end of the chain is still signalled by the
                                // users-count branch.
                                if (decodedData >= 3)
                                {
                                    Object xCyberCellRequest = new c32cs_std_read_cell("Read CS Ed 3 Type", IEDAddressAsByte, 0xF4);
                                    ((c32cs.Ic32cs_Request)xCyberCellRequest).Response += deviceCSEd3Type_Response;
                                    C32CsInstance.Add_request(ref xCyberCellRequest);
                                }
                            }
                            else
                            {
                                WaitOnTransferResults.Set();
                            }
                            break;
                        case "Read Users Count":
                            // With a count of zero or less, no name read is queued and the chain
                            // ends here.
                            m_NumOfUsers = DecodeRecivedIntegerValue(objResponse);
                            if(m_NumOfUsers > 0)
                            {
                                Object CyberCellRequest = new c32cs_std_read_cell("Read Users Name", IEDAddressAsByte, 0x2521);
                                ((c32cs.Ic32cs_Request)CyberCellRequest).Response += device_Response;
                                C32CsInstance.Add_request(ref CyberCellRequest);
                            }
                            else
                            {
                                WaitOnTransferResults.Set();
                            }
                            break;
                        case "Read Users Name":
                            m_UserList.Add(DecodeReceivedStringValue(objResponse));
                            // The next name is read at 0x2521 plus the counter before it is
                            // incremented, and the chain stops once the counter equals the users
                            // count; the counter is not reset in this handler, so its starting
                            // value decides how many names are read.
                            if(m_UserNumber == m_NumOfUsers)
                            {
                                WaitOnTransferResults.Set();
                            }
                            else
                            {
                                Object CyberCellRequest = new c32cs_std_read_cell("Read Users Name", IEDAddressAsByte, 0x2521 + m_UserNumber);
                                ((c32cs.Ic32cs_Request)CyberCellRequest).Response += device_Response;
                                C32CsInstance.Add_request(ref CyberCellRequest);
                                m_UserNumber++;
                            }
                            break;
                        default:
                            WaitOnTransferResults.Set();
                            break;
                    }
                }
                else
                {
                    CyberCellExists = false;
                    WaitOnTransferResults.Set();
                }
            }
            else
            {
                WaitOnTransferResults.Set();
            }
        }

        /// <summary>
        /// Only the success flag counts: a successful 0xF4 read sets IsCSEd3WithoutSAT true
        /// whatever the cell holds, while a failure or an unknown owner leaves it false.
        /// </summary>
        void deviceCSEd3Type_Response(object pOwner, c32cs_net_wrapper.c32cs_data pData, bool pResult)
        {
            c32cs.Ic32cs_Request objResponse = pOwner as c32cs.Ic32cs_Request;
            IsCSEd3WithoutSAT = false;
            if (objResponse != null)
            {
                if (pResult)
                {
                    IsCSEd3WithoutSAT = true;
                }
            }
        }

        /// <summary>
        /// Queues four reads that all report to deviceInfo_Response. The banner read is queued
        /// later from the column-reference reply. Only the banner decode, a failed column-reference
        /// read or an unknown name signal WaitOnTransferResults.
        /// </summary>
        protected override void Try_GetDeviceInfo()
        {
            //info device Courier
            Object deviceInfoReques = new c32cs_Identify_device("Read Device Info", IEDAddressAsByte);
            ((c32cs.Ic32cs_Request)deviceInfoReques).Response += new c32cs.Ic32cs_Request.ResponseEventHandler(deviceInfo_Response);
            C32CsInstance.Add_request(ref deviceInfoReques);

            Object readSerialVersion = new c32cs_std_read_cell("Read Serial Number", IEDAddressAsByte, 0x0008);
            ((c32cs.Ic32cs_Request)readSerialVersion).Response += new c32cs.Ic32cs_Request.ResponseEventHandler(deviceInfo_Response);
            C32CsInstance.Add_request(ref readSerialVersion);

            Object readSoftwareReference = new c32cs_std_read_cell("Read Software Reference", IEDAddressAsByte, 0x0011);
            ((c32cs.Ic32cs_Request)readSoftwareReference).Response += new c32cs.Ic32cs_Request.ResponseEventHandler(deviceInfo_Response);
            C32CsInstance.Add_request(ref readSoftwareReference);

            Object readRelayRefColumnMenu = new c32cs_std_read_cell("Read Column Ref Menu Cell Value", IEDAddressAsByte, 0xBF12);
            ((c32cs.Ic32cs_Request)readRelayRefColumnMenu).Response += new c32cs.Ic32cs_Request.ResponseEventHandler(deviceInfo_Response);
            C32CsInstance.Add_request(ref readRelayRefColumnMenu);
        }

        /// <summary>
        /// pResult is not checked here; each decoder tests Request_Successful itself and adds to
        /// m_DeviceInfo only on success.
        /// </summary>
        void deviceInfo_Response(object pOwner, c32cs_net_wrapper.c32cs_data pData, bool pResult)
        {
            c32cs.Ic32cs_Request objResponse = pOwner as c32cs.Ic32cs_Request;
            if (objResponse != null)
            {
                switch (objResponse.Name.ToString())
                {
                    case "Read Device Info":
                        DecodeDeviceInfoReceivedValue(objResponse);
                        break;
                    case "Read Serial Number":
                        DecodeSerialVersionValue(objResponse);
                        break;
                    case "Read Software Reference":
                        DecodeSoftwareReferenceValue(objResponse);
                        break;
                    case "Read Banner Cell Value":
                        DecodeRelayBannerValue(objResponse);
                        break;
                    case "Read Column Ref Menu Cell Value":
                        DecodeColumnRefMenu(objResponse);
                        break;
                    default:
                        WaitOnTransferResults.Set();
                        break;
                }
            }
        }

        private void DecodeColumnRefMenu(c32cs.Ic32cs_Request response)
        {
            c32cs_std_read_cell testResponse = response as c32cs_std_read_cell;
            if (testResponse != null && testResponse.Request_Successful)
            {
                cdStdValue decodedMessage = new cdStdValue();

                byte[] receivedData = testResponse.Courier_data;

                // int.Parse needs the decoded value to print as a decimal integer. Setting bit 0
                // gives the banner cell: column 0x0B00 becomes 0x0B01, and a number whose bit 0 is
                // already set is used unchanged.
                int columnNumber = int.Parse(decodedMessage.Decode_value(ref receivedData).ToString());

                Object readRelayBanner = new c32cs_std_read_cell("Read Banner Cell Value", IEDAddressAsByte, columnNumber | 0x01);
                ((c32cs.Ic32cs_Request)readRelayBanner).Response += new c32cs.Ic32cs_Request.ResponseEventHandler(deviceInfo_Response);
                C32CsInstance.Add_request(ref readRelayBanner);
            }
            else
            {
                WaitOnTransferResults.Set();
            }
        }

        /// <summary>
        /// Takes three fields from the identify reply, each decoded the same way and stored under
        /// its own m_DeviceInfo key.
        /// </summary>
        private void DecodeDeviceInfoReceivedValue(c32cs.Ic32cs_Request response)
        {
            c32cs_Identify_device testResponse = response as c32cs_Identify_device;

            if (testResponse != null)
            {
                if (testResponse.Request_Successful)
                {
                    cdStdValue decodedMessage = new cdStdValue();
                    byte[] receivedData;

                    receivedData = testResponse.Model_number;
                    m_DeviceInfo.Add("Model Number", decodedMessage.Decode_value(ref receivedData).ToString());

                    receivedData = testResponse.Relay_description;
                    m_DeviceInfo.Add("Description", decodedMessage.Decode_value(ref receivedData).ToString());

                    receivedData = testResponse.Relay_plant_ref;
                    m_DeviceInfo.Add("Plant Ref", decodedMessage.Decode_value(ref receivedData).ToString());
                }
            }
        }

        private void DecodeSerialVersionValue(c32cs.Ic32cs_Request response)
        {
            c32cs_std_read_cell testResponse = response as c32cs_std_read_cell;
            if (testResponse != null)
            {
                if (testResponse.Request_Successful)
                {
                    cdStdValue decodedMessage = new cdStdValue();

                    byte[] receivedData = testResponse.Courier_data;
                    m_DeviceInfo.Add("Serial Version", decodedMessage.Decode_value(ref receivedData).ToString());
                }
            }
        }

        private void DecodeSoftwareReferenceValue(c32cs.Ic32cs_Request response)
        {
            c32cs_std_read_cell testResponse = response as c32cs_std_read_cell;
            if (testResponse != null)
            {
                if (testResponse.Request_Successful)
                {
                    cdStdValue decodedMessage = new cdStdValue();

                    byte[] receivedData = testResponse.Courier_data;
                    m_DeviceInfo.Add("Software Reference", decodedMessage.Decode_value(ref receivedData).ToString());
                }
            }
        }

        private void DecodeRelayBannerValue(c32cs.Ic32cs_Request response)
        {
            c32cs_std_read_cell testResponse = response as c32cs_std_read_cell;
            if (testResponse != null)
            {
                if (testResponse.Request_Successful)
                {
                    cdStdValue decodedMessage = new cdStdValue();

                    byte[] receivedData = testResponse.Courier_data;
                    m_DeviceInfo.Add("Relay Banner", decodedMessage.Decode_value(ref receivedData).ToString());
                }
            }

            // Signals whether or not the banner read succeeded, ending the device-info wait with
            // the read that was queued last.
            WaitOnTransferResults.Set();
        }

        #endregion
        /// <summary>
        /// Returns true only when the reply left OperationResult at SUCCESS. The decoded text is
        /// left in ReadValue, and any exception, such as an address overflow, gives false.
        /// </summary>
        public bool ReadCellValue(ushort cellAddress)
        {
            bool result = false;

            try
            {
                ushort recalculatedCellAddress = ConverAddressToDirectOne(cellAddress);

                c32cs_std_read_cell request = new c32cs_std_read_cell(READING_CELL_PROCEDURE_NAME, IEDAddressAsByte, recalculatedCellAddress);

                result = CallRequest(request);
            }
            catch (Exception e)
            {

            }

            return result;
        }

        /// <summary>
        /// Attaches request_Response, queues the request and blocks until that handler releases the
        /// semaphore. The return value comes from the OperationResult the handler wrote, so true
        /// means SUCCESS.
        /// </summary>
        private bool CallRequest(c32cs.Ic32cs_Request request)
        {
            try
            {
                request.Response += new c32cs.Ic32cs_Request.ResponseEventHandler(request_Response);
                object requestObject = request;
                C32CsInstance.Add_request(ref requestObject);
                Semaphore.WaitOne();
            }
            catch (Exception e)
            {
                // Add_request or WaitOne throwing lands here; if queuing failed, WaitOne was
                // skipped and the call returns false.
                OperationResult = eResponseCode.FAILED;
            }

            if (OperationResult != eResponseCode.SUCCESS)
                return (false);

            return (true);
        }

        void request_Response(object pOwner, c32cs_net_wrapper.c32cs_data pData, bool pResult)
        {
            // SUCCESS is set first and overwritten on failure; the finally releases the semaphore,
            // so CallRequest wakes even when decoding throws.
            OperationResult = eResponseCode.SUCCESS;
            try
            {
                if (!pResult)
                {
                    if (pData.c32cs_response_code == ERR_NO_PASSWORD)
                        OperationResult = eResponseCode.NO_PASSWORD_E1;
                    else
                        OperationResult = eResponseCode.FAILED;
                }
                else
                {
                    OperationResult = ProcessResponseResults(pOwner);
                }

            }
            catch (Exception e)
            {
                OperationResult = eResponseCode.FAILED;
            }
            finally
            {
                Semaphore.Release();
            }
        }

        /// <summary>
        /// Domain-support and change-cell replies need no decoding and count as SUCCESS. A
        /// reading-cell reply is decoded into ReadValue. Any other name, or an owner that isn't a
        /// request, gives FAILED.
        /// </summary>
        private eResponseCode ProcessResponseResults(object pOwner)
        {
            c32cs.Ic32cs_Request request = pOwner as c32cs.Ic32cs_Request;

            if (request == null) return (eResponseCode.FAILED);

            eResponseCode res = eResponseCode.SUCCESS;

            switch (request.Name.ToString())
            {
                case DOMAIN_SUPPORT_PROCEDURE_NAME:
                case CHANGING_CELL_PROCEDURE_NAME:
                    break;

                case READING_CELL_PROCEDURE_NAME:
                    DecodeReceivedValue(request);
                    break;

                default:
                    res = eResponseCode.FAILED;
                    break;
            }

            return (res);
        }

        private void DecodeReceivedValue(c32cs.Ic32cs_Request response)
        {
            c32cs_std_read_cell testResponse = response as c32cs_std_read_cell;
            if (testResponse != null)
            {
                cdStdValue decodedMessage = new cdStdValue();

                byte[] receivedData = testResponse.Courier_data;
                ReadValue = decodedMessage.Decode_value(ref receivedData).ToString();
            }
        }

        /// <summary>
        /// Returns -1 when the reply isn't a cell read; Int32.Parse throws when the decoded text
        /// isn't a decimal integer.
        /// </summary>
        private Int32 DecodeRecivedIntegerValue(c32cs.Ic32cs_Request response)
        {
            c32cs_std_read_cell testResponse = response as c32cs_std_read_cell;
            if (testResponse != null)
            {
                cdStdValue decodedMessage = new cdStdValue();

                byte[] receivedData = testResponse.Courier_data;
                return (Int32.Parse(decodedMessage.Decode_value(ref receivedData).ToString()));
            }

            return(-1);
        }

        private string DecodeReceivedStringValue(c32cs.Ic32cs_Request response)
        {
            c32cs_std_read_cell testResponse = response as c32cs_std_read_cell;
            if (testResponse != null)
            {
                cdStdValue decodedMessage = new cdStdValue();

                byte[] receivedData = testResponse.Courier_data;
                return (decodedMessage.Decode_value(ref receivedData).ToString());
            }

            return String.Empty;
        }

        #region
        /// <summary>
        /// The outcome comes back through OperationResult, set by request_Response; the domain sent
        /// is DomainValue, 6.
        /// </summary>
        public eResponseCode CheckDomainSupport()
        {
            try
            {
                var request = new c32cs_Block_transfer_domain_supported(DOMAIN_SUPPORT_PROCEDURE_NAME,
                                                                        IEDAddressAsByte,
                                                                        Convert.ToUInt16(DomainValue));

                CallRequest(request);
            }
            catch (Exception e)
            {

            }

            return (OperationResult);
        }

        
        /// <summary>
        /// Written as Courier type 0x18 with its character count as length, e.g. "ABC" gives 3.
        /// Text longer than 255 characters makes Convert.ToByte throw before ChangeCellValue_Base's
        /// try is entered.
        /// </summary>
        public eResponseCode ChangeCellValue(ushort cellAddress, string cellValue)
        {
            return (ChangeCellValue_Base(cellAddress, 0x18, Convert.ToByte(cellValue.ToString().Length), cellValue));
        }
        
        /// <summary>
        /// Written as type 0x24 with a fixed length of 2 bytes.
        /// </summary>
        protected eResponseCode ChangeCellValue(ushort cellAddress, short cellValue)
        {
            return (ChangeCellValue_Base(cellAddress, 0x24, Convert.ToByte(2), cellValue));
        }

        /// <summary>
        /// Written as type 0x50 with the length of its decimal text as length: 6 gives 1, 12 gives
        /// 2, and -3 gives 2 because the minus sign counts.
        /// </summary>
        protected eResponseCode ChangeCellValue(ushort cellAddress, int valueIndex)
        {
            return (ChangeCellValue_Base(cellAddress, 0x50, Convert.ToByte(valueIndex.ToString().Length), valueIndex));
        }
        
        /// <summary>
        /// Encodes first, then moves the address onto the BF06 base and sends through CallRequest.
        /// An exception at any step sets FAILED, and the result is read back from OperationResult
        /// either way.
        /// </summary>
        protected eResponseCode ChangeCellValue_Base(ushort cellAddress, byte courierType, byte courierLength, object cellValue)
        {
            byte[] recBytes;

            ushort recalculatedCellAddress = 0;
            try
            {
                recBytes = new ceStdValue().Encode_value(courierType, courierLength, cellValue);

                recalculatedCellAddress = ConverAddressToDirectOne(cellAddress);

                c32cs_std_change_cell request = new c32cs_std_change_cell(CHANGING_CELL_PROCEDURE_NAME, IEDAddressAsByte,
                                                                       recalculatedCellAddress, recBytes);

                CallRequest(request);
            }
            catch (Exception e)
            {
                OperationResult = eResponseCode.FAILED;
            }

            return (OperationResult);
        }
        #endregion

        #region Version
        /// <summary>
        /// An Int16 argument picks the short overload, so the version goes out as type 0x24 with
        /// length 2 at the relative VERSION_ADDRESS.
        /// </summary>
        public eResponseCode ChangeVersionRecordValue(Int16 value)
        {
            return (ChangeCellValue(VERSION_ADDRESS, value));
        }
        #endregion

    }
}
