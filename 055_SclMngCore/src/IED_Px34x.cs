/*
 * Wraps an IED element with operations for one device family: naming, default addressing, reading
 * private flags, and building GOOSE subscription, GOOSE publishing and report control blocks. The
 * constructor creates three helper objects and hands each one this wrapper. SetGooseSubcribing,
 * SetGSEControl and SetReportControl pass their work to those helpers. Most lookups go through the
 * IED's first access point and its server. Private entries are read and written by type name,
 * using the constants declared at the top.
 */
using System.Linq;

namespace SclMng.Core
{
    public class IED_Px34x
    {
        /// <summary>
        /// Type names of IED-level Private entries and parameters; IsFpnSupported,
        /// IsProcessBusSupported and RemovePbSupport look entries up by these exact strings.
        /// </summary>
        public static readonly string SCL_V_IED_type_FennoZa_ModellingToolID = "FennoZa-ModellingToolID";
        public static readonly string SCL_V_IED_type_FennoZa_ModellingToolVersion = "FennoZa-ModellingToolVersion";
        public static readonly string SCL_V_IED_type_FennoZa_CIDVersion = "FennoZa-CIDVersion";
        public static readonly string SCL_V_IED_type_FennoZa_FlexiblePnVersion = "FennoZa-FlexiblePnVersion";
        public static readonly string SCL_V_IED_type_FennoZa_PBSupported = "FennoZa-PBSupported";
        public static readonly string SCL_V_IED_type_FennoZa_ModelNumber = "FennoZa-ModelNumber";
        public static readonly string SCL_V_IED_type_FennoZa_SNTPServers = "FennoZa-SNTPServers";
        public static readonly string SCL_V_IED_type_SNTP_Poll_Rate = "SNTP Poll Rate";
        public static readonly string SCL_V_IED_type_SNTP_External_Server_1_IP_Addres = "SNTP External Server 1 IP Address";
        public static readonly string SCL_V_IED_type_SNTP_External_Server_2_IP_Addres = "SNTP External Server 2 IP Address";
        public static readonly string SCL_V_IED_type_FennoZa_TimeServer = "FennoZa-TimeServer";
        public static readonly string SCL_V_IED_type_FennoZa_UniqueID = "FennoZa-UniqueID";

        private IED Ied;
        private GooseSubcribing_Px34x gooseSubcribing;
        private GoosePublishing_Px4x goosePublishing;
        private ReportControl_Px34X reportControl;

        /// <summary>
        /// Ied is assigned before the helpers are built, and each helper receives this wrapper.
        /// </summary>
        public IED_Px34x(IED ied)
        {
            Ied = ied;
            gooseSubcribing = new GooseSubcribing_Px34x(this);
            goosePublishing = new GoosePublishing_Px4x(this);
            reportControl = new ReportControl_Px34X(this);
        }

        public IED GetIed()
        {
            return( Ied);
        }

        public ConnectedAP GetFirstConnectAp()
        {
            // Only the first access point is used, and First() throws when the IED has none.
            return Ied.GetAccessPoints().First().GetConnectedAP();
        }
        public LDevice GetSystemLDevice()
        {
            LDevice lDevice = null;
            // Looks for the LDevice whose inst matches the default system name. If no such inst
            // exists, the first LDevice of the server is taken instead, and First() throws when
            // the server has none.
            lDevice = Ied.GetAccessPoints().First().GetServer().GetLDevice(SclDef.SCL_V_Default_System_LDevice);
            if (lDevice == null)
            {
                lDevice = Ied.GetAccessPoints().First().GetServer().GetLDevices().First();
            }
            return lDevice;
        }

        public bool SetGooseSubcribing(string paramLdInst, GooseSubcribing_Px34x.Param paramLNLocation, VI_Px34x.Param paramVIDef)
        {
            LDevice lDevice = null;
            // A null or empty inst selects the system LDevice. A named inst that the server lacks
            // returns false before the subscription helper is called.
            if (string.IsNullOrEmpty(paramLdInst))
            {
                lDevice = GetSystemLDevice();
            }
            else
            {
                lDevice = Ied.GetAccessPoints().First().GetServer().GetLDevice(paramLdInst);
                if (lDevice == null)
                {
                    return false;
                }
            }

            return gooseSubcribing.LoadOrBuild(lDevice, paramLNLocation, paramVIDef);
        }

        public bool SetGSEControl(uint nb)
        {
            return goosePublishing.BuildGSEControl(nb);
        }

        public bool SetReportControl(uint nbUrcb, uint nbBrcb, uint bufTime, ReportControl_Px34X.TrgOps trgOps,  ReportControl_Px34X.OptFields optFields)
        {
            return reportControl.BuildReportControl(nbUrcb, nbBrcb, bufTime, trgOps, optFields);
        }

        private void SetAddressDefault(ConnectedAP ap, string name)
        {
            // The subnetwork name is forced to NONE1 and the ConnectedAP is pointed at the given
            // IED name.
            ap.GetSubNetwork().SclAname = "NONE1";
            ap.SclAiedName = name;
            Address address = ap.GetAddress();
            // IP, subnet mask and gateway all receive the same default IP value, and the three OSI
            // selectors get their own defaults.
            address.AddOrUpdateP(SclDef.SCL_V_ConnectedAP_AddressP_type_IP, SclDef.SCL_V_ConnectedAP_AddressP_IP_Default);
            address.AddOrUpdateP(SclDef.SCL_V_ConnectedAP_AddressP_type_IP_SUBNET, SclDef.SCL_V_ConnectedAP_AddressP_IP_Default);
            address.AddOrUpdateP(SclDef.SCL_V_ConnectedAP_AddressP_IP_GATEWAY, SclDef.SCL_V_ConnectedAP_AddressP_IP_Default);
            address.AddOrUpdateP(SclDef.SCL_V_ConnectedAP_AddressP_type_OSI_PSEL, SclDef.SCL_V_ConnectedAP_AddressP_OSI_PSEL_Default);
            address.AddOrUpdateP(SclDef.SCL_V_ConnectedAP_AddressP_type_OSI_SSEL, SclDef.SCL_V_ConnectedAP_AddressP_OSI_SSEL_Default);
            address.AddOrUpdateP(SclDef.SCL_V_ConnectedAP_AddressP_type_OSI_TSEL, SclDef.SCL_V_ConnectedAP_AddressP_OSI_TSEL_Default);

            // The same defaults are repeated in Private entries for the second address.
            ap.AddOrUpdatePrivate(SclDef.SCL_V_ConnectedAP_Private_type_2nd_IP, SclDef.SCL_V_ConnectedAP_AddressP_IP_Default);
            ap.AddOrUpdatePrivate(SclDef.SCL_V_ConnectedAP_Private_type_2nd_IP_SUBNET, SclDef.SCL_V_ConnectedAP_AddressP_IP_Default);
            ap.AddOrUpdatePrivate(SclDef.SCL_V_ConnectedAP_Private_2nd_IP_GATEWAY, SclDef.SCL_V_ConnectedAP_AddressP_IP_Default);
            ap.AddOrUpdatePrivate(SclDef.SCL_V_ConnectedAP_Private_type_2nd_OSI_PSEL, SclDef.SCL_V_ConnectedAP_AddressP_OSI_PSEL_Default);
            ap.AddOrUpdatePrivate(SclDef.SCL_V_ConnectedAP_Private_type_2nd_OSI_SSEL, SclDef.SCL_V_ConnectedAP_AddressP_OSI_SSEL_Default);
            ap.AddOrUpdatePrivate(SclDef.SCL_V_ConnectedAP_Private_type_2nd_OSI_TSEL, SclDef.SCL_V_ConnectedAP_AddressP_OSI_TSEL_Default);
        }

        public void SetName(string name , bool isTemplate)
        {
            // The name is always replaced; only templates also get default addressing and a header
            // rewrite.
            Ied.SclAname = name;
            if (isTemplate)
            {
                SetAddressDefault(Ied.GetAccessPoints().First().GetConnectedAP(), name);

                // The header id takes the IED type, and version and revision are both set to 1.
                // For example, a template of type X yields header id X, version 1 and revision 1.
                Ied.GetSCL().GetHeader().SclAid = Ied.SclAtype;
                Ied.GetSCL().GetHeader().SclAversion = "1";
                Ied.GetSCL().GetHeader().SclArevision = "1";
            }
        }

        public bool IsFpnSupported(out string version)
        {
            bool isFpnSupported = true;
            Private privateTmp1;
            // version receives whatever GetPrivate returns for the FlexiblePnVersion type.
            version = Ied.GetPrivate(SCL_V_IED_type_FennoZa_FlexiblePnVersion, out privateTmp1);
            return isFpnSupported;
        }

        public bool IsProcessBusSupported()
        {
            bool isSupported = false;
            Private privateTmp1;
            // This is an exact, case-sensitive match on the string true, so True, false or any
            // other value gives false.
            if (Ied.GetPrivate(SCL_V_IED_type_FennoZa_PBSupported, out privateTmp1)== "true")
            {
                isSupported = true;
            }
            return isSupported;
        }

        public void RemovePbSupport()
        {
            // false is written only when the flag currently reads true, so an IED without the
            // entry gets no new Private.
            if (IsProcessBusSupported())
            {
                Ied.AddOrUpdatePrivate(SCL_V_IED_type_FennoZa_PBSupported, "false");
            }
        }
    }
}
