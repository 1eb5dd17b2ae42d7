/*
 * Switches an IED's access point communication settings between the live Address P values and
 * values kept in Private elements, and can split a second process-bus access point off the first
 * one or merge it back. Px34xAp.TransformationUpdate decodes the SbusAp and PbusAp parameters and
 * maps them to rows of LstApCfg through TryGetCfg. It then runs Export for a normalised SCD origin
 * or Import for an original SCD origin. Both paths reach Convert, which swaps ConnectedAP and GSE
 * values and may rename the access point, while ServicesCfg moves Services limits between IED and
 * access point level. When no process bus is split out, the Remove* helpers park the last gcb
 * control blocks and the LN0 Inputs in private databases on Export, and the Add* helpers read them
 * back on a later Import.
 */
using SclMng.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using static SclMng.Core.SclDef;
using static SclMng.Core.SclElement;
using static SclMng.Core.SclTransformationDefinition;

namespace SclMng.Plugin.Tr
{
    /// <summary>
    /// Static helpers for the Px34xAp plugin nested at the end. Their only state is the logger and
    /// the fixed LstApCfg table; every change is made directly on the SCL objects passed in.
    /// </summary>
    class TrAp
    {
        /// <summary>
        /// ApMode values come from DecodeParameter. In TryGetCfg only Red and NoRed, plus None for
        /// the process bus, map to a configuration; Both and Swap make it return false.
        /// </summary>
        public enum ApMode { ApMode_Red, ApMode_NoRed, ApMode_Both, ApMode_None, ApMode_Swap }
        /// <summary>
        /// ApRef, ApType and ApRed together describe one LstApCfg row; ApType and ApRed are the
        /// only fields the lookups match on.
        /// </summary>
        internal enum ApRef { AP1, AP2, AP3, AP4 }
        internal enum ApType { SBUS, PBUS }
        internal enum ApRed { NoRed, Red }

        /// <summary>
        /// Shared by the static helpers and by Px34xAp, which reaches it as TrAp.logger.
        /// </summary>
        static NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();

        #region other constants
        /// <summary>
        /// Private type under which SaveCurrentApIfNeeded stores the first access point name on the
        /// IED and LoadCurrentAp reads it back and removes it.
        /// </summary>
        public static readonly string SCL_V_IED_type_ZallanexSclMngTrSbus = "ZallanexSclMngTrSbus";
        /// <summary>
        /// Instance of the LDevice whose LN0 holds the GSEControls and Inputs parked by the
        /// process-bus backup.
        /// </summary>
        public static readonly string SCL_V_IED_LD = "System";
        /// <summary>
        /// Name of the private database that PbBackupRestore opens on both LN0 and the ConnectedAP;
        /// it is deleted after a restore.
        /// </summary>
        public static readonly string PB_DatabaseName = "FennoZa_PB";

        /// <summary>
        /// Fallbacks that SwapGsePrivateAndP writes into missing GSE MAC, APPID, VLAN and VLAN
        /// priority privates. A value equal to its fallback is never copied over a different
        /// Address P value.
        /// </summary>
        private static readonly string SCL_DefMac = "01-0C-CD-01-00-00";
        private static readonly string SCL_DefAppId = "0000";
        private static readonly string SCL_DefVlan = "000";
        private static readonly string SCL_DefVlanPriority = "4";

        #endregion

        #region private / internal 



        /// <summary>
        /// One row of the access point table: the name to give the access point, its reference,
        /// whether it is the redundant variant, and which bus it serves.
        /// </summary>
        internal class ApCfg
        {
            public string ApName { get; set; }
            public ApRef ApRef { get; set; }
            public ApRed ApRed { get; set; }
            public ApType ApType { get; set; }



            /// <summary>
            /// Factory used only to fill LstApCfg.
            /// </summary>
            public static ApCfg Create(string name, ApRef @ref, ApRed red, ApType type)
            {
                return (new ApCfg { ApName = name, ApRef = @ref, ApRed = red, ApType = type });
            }
        }


        /// <summary>
        /// Holds exactly one row per bus and redundancy pair, so each Find in TryGetCfg and
        /// ExportWithProcessBus matches one row: SBUS NoRed is AP1, SBUS Red is AP2, PBUS NoRed is
        /// AP3 and PBUS Red is AP4.
        /// </summary>
        static List<ApCfg> LstApCfg = new List<ApCfg>()
            {
            ApCfg.Create("AP1",ApRef.AP1,ApRed.NoRed,ApType.SBUS),
            ApCfg.Create("AP2",ApRef.AP2,ApRed.Red,ApType.SBUS),
            ApCfg.Create("AP3",ApRef.AP3,ApRed.NoRed,ApType.PBUS),
            ApCfg.Create("AP4",ApRef.AP4,ApRed.Red,ApType.PBUS)
           };

        /// <summary>
        /// definition for all services
        /// </summary>
        internal class ServicesCfg
        {
            /// <summary>
            /// These limits are read from existing Services elements. Because they are UInt16, any
            /// attribute that is negative or above 65535 makes its Try* reader fail, and the whole
            /// ServicesCfg then comes out null.
            /// </summary>
            public UInt16 ClientServices_maxGoose { get; set; }

            /// <summary>
            /// Never read from the SCL: both Create overloads set it to 8, and only the PBUS
            /// template uses it.
            /// </summary>
            public UInt16 ClientServices_maxSMV { get; set; }
            public UInt16 ConfDataSet_max { get; set; }
            public UInt16 ConfDataSet_maxAttributes { get; set; }
            public UInt16 ConfSigRef_max { get; set; }
            public UInt16 GOOSE_max { get; set; }
            public UInt16 ConfReportControl_max { get; set; }
            public UInt16 DynAssociation_max { get; set; }

            /// <summary>
            /// Placeholders follow the argument order of FormatService: {0} maxGOOSE, {1} data-set
            /// max, {2} maxAttributes, {3} GOOSE max and {4} ConfSigRef max. This is the reduced
            /// IED-level block written on export.
            /// </summary>
            static string xmlserviceIed =
              @"
            <Root xmlns=""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">
        		<Services nameLength=""64"">
			<ClientServices goose=""true"" maxGOOSE=""{0}"">
				<TimeSyncProt sntp=""true"" c37_238=""false"" other=""false""/>
			</ClientServices>
			<ConfDataSet max=""{1}"" maxAttributes=""{2}"" modify=""true""/>
			<GSESettings cbName=""Fix"" datSet=""Conf"" appID=""Conf""/>
			<GOOSE max=""{3}""/>
			<ConfLNs fixLnInst=""true"" fixPrefix=""true""/>
			<ConfSigRef max=""{4}""/>
			<SMVsc max=""0""/>
		    </Services>
            </Root>";

            /// <summary>
            /// SBUS access point block. Only {5}, the report-control limit, and {6}, the
            /// association limit, are filled; the client GOOSE and data-set limits stay at IED
            /// level.
            /// </summary>
            static string xmlserviceSbus =
              @"
                <Root xmlns=""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">
                <Services nameLength=""64"">
                <ClientServices sv=""false"" bufReport=""false"" unbufReport=""false""/>
				<DynAssociation max=""{6}""/>
				<SettingGroups/>
				<GetDirectory/>
				<GetDataObjectDefinition/>
				<DataObjectDirectory/>
				<GetDataSetValue/>
				<DataSetDirectory/>
				<ReadWrite/>
				<GetCBValues/>
				<ConfReportControl max=""{5}"" bufMode=""both"" bufConf=""false""/>
				<ReportSettings cbName=""Conf"" datSet=""Conf"" rptID=""Dyn"" optFields=""Dyn"" bufTime=""Dyn"" trgOps=""Dyn"" intgPd=""Dyn"" resvTms=""true"" owner=""true""/>
				<FileHandling mms=""true""/>
                </Services>
                </Root>";

            /// <summary>
            /// PBUS access point block. It takes only {7}, the fixed SMV count, and pins the
            /// association and report limits to zero.
            /// </summary>
            static string xmlservicePbus =
              @"
                <Root xmlns=""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">
                <Services nameLength=""64"">
                <ClientServices sv=""true"" maxSMV=""{7}"" bufReport=""false"" unbufReport=""false""/>
				<DynAssociation max=""0""/>
				<ConfReportControl max=""0""/>
				<SMVsc max=""0""/>
                </Services>
                </Root>";



            /// <summary>
            /// Combined IED-level block written on import with process bus. It uses every
            /// placeholder of the IED and SBUS templates ({0} to {6}), so it reunites what export
            /// split apart.
            /// </summary>
            private static string xmlserviceInternal =
              @"
            <Root xmlns=""http://www.iec.ch/61850/2003/SCL"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">
            <Services nameLength=""64"">
        	<ClientServices goose=""true"" maxGOOSE=""{0}"">
			<TimeSyncProt sntp=""true"" c37_238=""false"" other=""false""/>
			</ClientServices>
			<DynAssociation max=""{6}""/>
			<SettingGroups/>
			<GetDirectory/>
			<GetDataObjectDefinition/>
			<DataObjectDirectory/>
			<GetDataSetValue/>
			<DataSetDirectory/>
			<ConfDataSet max=""{1}"" maxAttributes=""{2}"" modify=""true""/>
			<ReadWrite/>
			<GetCBValues/>
			<ConfReportControl max=""{5}"" bufMode=""both"" bufConf=""false""/>
			<ReportSettings cbName=""Conf"" datSet=""Conf"" rptID=""Dyn"" optFields=""Dyn"" bufTime=""Dyn"" trgOps=""Dyn"" intgPd=""Dyn"" resvTms=""true"" owner=""true""/>
			<GSESettings cbName=""Conf"" datSet=""Conf"" appID=""Conf""/>
			<ConfLNs fixLnInst=""true"" fixPrefix=""true""/>
			<GOOSE max=""{3}""/>
			<FileHandling mms=""true""/>
			<ConfSigRef max=""{4}""/>
            </Services>
            </Root>";

            /// <summary>
            /// string.Format ignores arguments that a template does not reference, so one argument
            /// list serves all four templates. A literal brace added to a template would have to be
            /// doubled, or the call throws FormatException.
            /// </summary>
            private static string FormatService(string xml, ServicesCfg servicesCfg)
            {
                return string.Format(xml, servicesCfg.ClientServices_maxGoose,
                          servicesCfg.ConfDataSet_max,
                          servicesCfg.ConfDataSet_maxAttributes,
                          servicesCfg.GOOSE_max,
                          servicesCfg.ConfSigRef_max,
                          servicesCfg.ConfReportControl_max, servicesCfg.DynAssociation_max,
                          servicesCfg.ClientServices_maxSMV
                          );
            }
            /// <summary>
            /// Builds a configuration from a single Services element; the export wrappers use it on
            /// the IED Services, which then still hold every limit. The result is null unless all
            /// six readers succeed.
            /// </summary>
            public static ServicesCfg Create(Services services)
            {
                ServicesCfg servicesCfg = null;

                UInt16 clientServices_maxGoose_ = 0;
                UInt16 clientServices_maxSMV_ = 8;
                UInt16 gooseServices_max_ = 0;

                UInt16 confDataSet_max_ = 0;
                UInt16 confDataSet_maxAttributes_ = 0;
                UInt16 confSigRef_max_ = 0;
                UInt16 confReportControl_max_ = 0;
                UInt16 dynAssociation_max_ = 0;
                bool allItemFound = true;

                // Each reader runs even after an earlier one has failed; the single allItemFound
                // flag decides the outcome at the end.
                if (TryGetClientServices_maxGoose(services, ref clientServices_maxGoose_) == false) { allItemFound = false; };

                if (TryGetGOOSE_max(services, ref gooseServices_max_) == false) { allItemFound = false; };

                if (TryGetConfDataSet_max(services, ref confDataSet_max_, ref confDataSet_maxAttributes_) == false) { allItemFound = false; };

                if (TryGetConfSigRef_max(services, ref confSigRef_max_) == false) { allItemFound = false; };

                if (TryGetConfReportControl_max(services, ref confReportControl_max_) == false) { allItemFound = false; };

                if (TryGetDynAssociation_max(services, ref dynAssociation_max_) == false) { allItemFound = false; };
                // A null result makes CreateServices leave the existing Services untouched.
                if (allItemFound)
                {
                    servicesCfg = new ServicesCfg
                    {
                        ClientServices_maxGoose = clientServices_maxGoose_,
                        ClientServices_maxSMV = clientServices_maxSMV_,
                        GOOSE_max = gooseServices_max_,
                        ConfDataSet_max = confDataSet_max_,
                        ConfDataSet_maxAttributes = confDataSet_maxAttributes_,
                        ConfSigRef_max = confSigRef_max_,
                        ConfReportControl_max = confReportControl_max_,
                        DynAssociation_max = dynAssociation_max_
                    };
                }
                return servicesCfg;
            }
            /// <summary>
            /// Reverses the export split. The GOOSE, data-set and signal-reference limits come from
            /// the IED Services, and the report-control and association limits come from the SBUS
            /// access point Services. The result is null if any value is missing or is not a valid
            /// UInt16.
            /// </summary>
            public static ServicesCfg Create(Services servicesIed, Services servicesApSbus, Services servicesApPbus)
            {
                ServicesCfg servicesCfg = null;

                UInt16 clientServices_maxGoose_ = 0;
                UInt16 clientServices_maxSMV_ = 8;
                UInt16 gOOSE_max_ = 0;

                UInt16 confDataSet_max_ = 0;
                UInt16 confDataSet_maxAttributes_ = 0;
                UInt16 confSigRef_max_ = 0;
                UInt16 confReportControl_max_ = 0;
                UInt16 dynAssociation_max_ = 0;
                bool allItemFound = true;

                if (TryGetClientServices_maxGoose(servicesIed, ref clientServices_maxGoose_) == false) { allItemFound = false; };

                if (TryGetGOOSE_max(servicesIed, ref gOOSE_max_) == false) { allItemFound = false; };

                if (TryGetConfDataSet_max(servicesIed, ref confDataSet_max_, ref confDataSet_maxAttributes_) == false) { allItemFound = false; };

                if (TryGetConfSigRef_max(servicesIed, ref confSigRef_max_) == false) { allItemFound = false; };

                // After export, the report-control and association limits sit on the SBUS access
                // point, hence the different source for these two.
                if (TryGetConfReportControl_max(servicesApSbus, ref confReportControl_max_) == false) { allItemFound = false; };

                if (TryGetDynAssociation_max(servicesApSbus, ref dynAssociation_max_) == false) { allItemFound = false; };
                if (allItemFound)
                {
                    servicesCfg = new ServicesCfg
                    {
                        ClientServices_maxGoose = clientServices_maxGoose_,
                        ClientServices_maxSMV = clientServices_maxSMV_,
                        GOOSE_max = gOOSE_max_,
                        ConfDataSet_max = confDataSet_max_,
                        ConfDataSet_maxAttributes = confDataSet_maxAttributes_,
                        ConfSigRef_max = confSigRef_max_,
                        ConfReportControl_max = confReportControl_max_,
                        DynAssociation_max = dynAssociation_max_
                    };
                }
                return servicesCfg;
            }


            /// <summary>
            /// Same pattern in every Try* reader: false when the child element is absent, its
            /// attribute is absent, or the text does not parse as UInt16 (for example "70000" or
            /// "-1"). A failed parse sets the ref value to 0 through TryParse; a missing element or
            /// attribute leaves the caller's value.
            /// </summary>
            private static bool TryGetClientServices_maxGoose(Services services, ref UInt16 clientServices_maxGoose)
            {
                bool foundElement = true;
                if (services.GetClientServices() != null)
                {
                    if (services.GetClientServices().SclAmaxGOOSE != null)
                    {
                        if (!UInt16.TryParse(services.GetClientServices().SclAmaxGOOSE, out clientServices_maxGoose)) { foundElement = false; }
                    }
                    else
                    { foundElement = false; }
                }
                else { foundElement = false; }

                return foundElement;
            }

            private static bool TryGetGOOSE_max(Services services, ref UInt16 gOOSE_max)
            {
                bool foundElement = true;
                if (services.GetGOOSE() != null)
                {
                    if (services.GetGOOSE().SclAmax != null)
                    {
                        if (!UInt16.TryParse(services.GetGOOSE().SclAmax, out gOOSE_max)) { foundElement = false; }
                    }
                    else
                    { foundElement = false; }
                }
                else { foundElement = false; }

                return foundElement;
            }

            /// <summary>
            /// The two attributes are checked independently. A valid max is still stored when
            /// maxAttributes is missing, but the method then returns false.
            /// </summary>
            private static bool TryGetConfDataSet_max(Services services, ref UInt16 max, ref UInt16 maxAttributes)
            {
                bool foundElement = true;
                if (services.GetConfDataSet() != null)
                {
                    if (services.GetConfDataSet().SclAmax != null)
                    {
                        if (!UInt16.TryParse(services.GetConfDataSet().SclAmax, out max)) { foundElement = false; }
                    }
                    else
                    { foundElement = false; }
                    if (services.GetConfDataSet().SclAmaxAttributes != null)
                    {
                        if (!UInt16.TryParse(services.GetConfDataSet().SclAmaxAttributes, out maxAttributes)) { foundElement = false; }
                    }
                    else
                    { foundElement = false; }
                }
                else { foundElement = false; }

                return foundElement;
            }

            private static bool TryGetConfSigRef_max(Services services, ref UInt16 confSigRef_max)
            {
                bool foundElement = true;
                if (services.GetConfSigRef() != null)
                {
                    if (services.GetConfSigRef().SclAmax != null)
                    {
                        if (!UInt16.TryParse(services.GetConfSigRef().SclAmax, out confSigRef_max)) { foundElement = false; }
                    }
                    else
                    { foundElement = false; }
                }
                else { foundElement = false; }

                return foundElement;
            }

            private static bool TryGetConfReportControl_max(Services services, ref UInt16 confReportControl_max)
            {
                bool foundElement = true;
                if (services.GetConfReportControl() != null)
                {
                    if (services.GetConfReportControl().SclAmax != null)
                    {
                        if (!UInt16.TryParse(services.GetConfReportControl().SclAmax, out confReportControl_max)) { foundElement = false; }
                    }
                    else
                    { foundElement = false; }
                }
                else { foundElement = false; }

                return foundElement;
            }

            private static bool TryGetDynAssociation_max(Services services, ref UInt16 dynAssociation_max)
            {
                bool foundElement = true;
                if (services.GetDynAssociation() != null)
                {
                    if (services.GetDynAssociation().SclAmax != null)
                    {
                        if (!UInt16.TryParse(services.GetDynAssociation().SclAmax, out dynAssociation_max)) { foundElement = false; }
                    }
                    else
                    { foundElement = false; }
                }
                else { foundElement = false; }

                return foundElement;
            }

            /// <summary>
            /// Reads the limits from servicesInternal and applies the given template; the three
            /// export-side wrappers below go through here.
            /// </summary>
            private static Services CreateServices(AccessPoint ap, IED ied, Services servicesInternal, string xmlTemplate)
            {
                ServicesCfg servicesCfg = TrAp.ServicesCfg.Create(servicesInternal);
                return CreateServices(ap, ied, xmlTemplate, servicesCfg);
            }



            /// <summary>
            /// Fills the template, parses it and loads its Services child, with the access point as
            /// parent or the IED when ap is null. If the configuration is null, the text is empty,
            /// or the list is not exactly one Services element, it returns null without touching
            /// the model.
            /// </summary>
            private static Services CreateServices(AccessPoint ap, IED ied, string xmlTemplate, ServicesCfg servicesCfg)
            {
                Services serv = null;
                if (servicesCfg != null)
                {
                    string xml = FormatService(xmlTemplate, servicesCfg);
                    if (!String.IsNullOrEmpty(xml))
                    {
                        // The template root is a Root wrapper in the SCL namespace. Only a
                        // one-element list from LoadAndCreateList is accepted below.
                        XElement el = XDocument.Parse(xml).Root;

                        List<SclElement> lst = Services.LoadAndCreateList(el, ap == null ? (SclElement)ied : (SclElement)ap);
                        if (lst != null && lst.Count == 1)
                        {
                            serv = lst.First() as Services;
                            if (serv != null)
                            {
                                // On an access point, the old Services element is removed before
                                // the new one is added, so the parent keeps a single Services
                                // element.
                                if (ap != null)
                                {
                                    Services baseAPServices = ap.GetServices();
                                    if (baseAPServices != null)
                                    {
                                        ap.RemoveServices(baseAPServices);
                                    }
                                    ap.AddServices(serv.GetXElement());
                                }
                                else
                                {
                                    Services baseIEDServices = ied.GetServices();
                                    if (baseIEDServices != null)
                                    {
                                        ied.RemoveServices(baseIEDServices);
                                    }
                                    // At IED level the new Services element goes before the first
                                    // AccessPoint, because the SCL schema orders Services ahead of
                                    // access points. First() throws InvalidOperationException if
                                    // the IED has no access point.
                                    ied.AddServices(serv.GetXElement(), null, SclPosition.Before, ied.GetAccessPoints().First());
                                }
                            }
                        }
                    }
                }
                return serv;
            }
            /// <summary>
            /// Export helper: copies the report and association limits from the given Services (the
            /// IED's, in ExportWithProcessBus) onto the SBUS access point.
            /// </summary>
            public static Services CreateServicesSbus(AccessPoint ap, Services servicesInternal)
            {
                return CreateServices(ap, null, servicesInternal, xmlserviceSbus);
            }
            /// <summary>
            /// Export helper: rewrites the IED-level Services from itself using the reduced IED
            /// template, dropping the entries now held on the SBUS access point.
            /// ExportWithProcessBus calls it last because the two access point helpers read the IED
            /// Services that this call replaces.
            /// </summary>
            public static Services CreateServicesIed(IED ied, Services servicesInternal)
            {
                return CreateServices(null, ied, servicesInternal, xmlserviceIed);
            }

            /// <summary>
            /// Export helper: gives the PBUS access point its block, with only the fixed SMV count
            /// taken from the configuration.
            /// </summary>
            public static Services CreateServicesPbus(AccessPoint ap, Services servicesInternal)
            {
                return CreateServices(ap, null, servicesInternal, xmlservicePbus);
            }

            /// <summary>
            /// Import helper: merges the IED and SBUS limits back into one IED-level Services block
            /// using the combined template.
            /// </summary>
            public static Services CreateServicesInternal(IED ied, Services servicesIed, Services servicesApSbus, Services servicesApPbus)
            {
                ServicesCfg servicesCfg = TrAp.ServicesCfg.Create(servicesIed, servicesApSbus, servicesApPbus);
                return CreateServices(null, ied, xmlserviceInternal, servicesCfg);
            }
        }

        /// <summary>
        /// address for each AP 
        /// </summary>
        internal class ApAddress
        {
        }

        #endregion

        /// <summary>
        /// Returns the highest number among GSEControls named exactly "gcb" plus two digits, or -1
        /// when none match. For gcb03, gcb07 and gcbX1 the result is 7; gcb1 and gcb100 are ignored
        /// because their length is not 5.
        /// </summary>
        private static int GetMaxNoPx34xGSEControl(LN0 ln0)
        {
            int max = -1;
            foreach (GSEControl scb in ln0.GetGSEControls())
            {
                int noTest;
                if (scb.SclAname.Length == 5 && scb.SclAname.StartsWith("gcb") && Int32.TryParse(scb.SclAname.Substring(3), out noTest))
                {
                    if (noTest > max)
                    {
                        max = noTest;
                    }
                }
            }
            return max;
        }
        #region private methods for all AP
        /// <summary>
        /// Puts back the Inputs element that RemovePbExpRef parked in the LN0 database.
        /// </summary>
        private static void AddbPbExpRef(LN0 ln0, SclPrivateDb ln0Db)
        {
            // restore
            XElement xInp = ln0Db.ReadXml(SCL_E_Inputs);
            ln0.AddInputs(xInp);
        }


        /// <summary>
        /// Copies the LN0 Inputs into the database before removing them. With no Inputs nothing is
        /// written, so a copy saved earlier stays in the database.
        /// </summary>
        private static void RemovePbExpRef(LN0 ln0, SclPrivateDb ln0Db)
        {
            Inputs inp = ln0.GetInputs();
            if (inp != null)
            {
                ln0Db.WriteXml(SCL_E_Inputs, inp.GetXElement());
                // suppress backup element
                ln0.RemoveInputs(inp);
            }
        }
        /// <summary>
        /// Zero-pads to two digits: 4 gives gcb04 and 12 gives gcb12. Numbers of 100 and above give
        /// longer names, which GetMaxNoPx34xGSEControl does not count.
        /// </summary>
        private static string BuildGseControlName(int no)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("gcb");

            sb.AppendFormat(no.ToString("00"));

            return sb.ToString();
        }
        /// <summary>
        /// Restores one control block that RemoveGSEControl saved under the same gcb name: the GSE
        /// returns to the ConnectedAP and the GSEControl returns to LN0. A name missing from either
        /// database is skipped without a message.
        /// </summary>
        private static void AddGSEControl(LN0 ln0, SclPrivateDb ln0Db, ConnectedAP cAp, SclPrivateDb cApDb, int no)
        {
            string gcbName = BuildGseControlName(no);

            #region publish 
            // Fix : apName, ldInst, cbName are not expected

            //implicit test            
            XElement xGseAp = cApDb.ReadXml(gcbName);
            // GSE is in the standard section(index0) and private section(index1)
            if (xGseAp != null)
            {
                cAp.AddGSE(xGseAp);
            }
            #endregion
            #region subscribe
            XElement xGse = ln0Db.ReadXml(gcbName);

            // backup/restore these items just to track subscription counters
            // no need to check if already present as last Backup is done after the last Restore.

            GSEControl curGcbLast = ln0.GetGSEControls().LastOrDefault();
            // position of GSECONTROL  is index 1 for SCL_VERSION_B and index 3(join with GSE in SCL section index 2) after for ed1 and ed2
            if (xGse != null)
            {
                // The current last GSEControl (null when LN0 has none) is passed as the position
                // reference for the restored element.
                ln0.AddGSEControl(xGse, curGcbLast);
            }
            #endregion
        }
        /// <summary>
        /// Re-adds the block numbers recorded by the last removal and raises the IED GOOSE max by
        /// the recorded count. With Nb 2 and NoMax 5, the loop adds gcb04 and gcb05, and a GOOSE
        /// max of 10 becomes 12. Nothing happens when either counter is missing from the database.
        /// </summary>
        private static void AddLastGSEControlAndUpdateService(IED ied, LN0 ln0, SclPrivateDb ln0Db, ConnectedAP cAp, SclPrivateDb cApDb)
        {
            int? startCounter = ln0Db.ReadInt(SCL_E_GSEControl + "#Nb");
            int? maxCounter = ln0Db.ReadInt(SCL_E_GSEControl + "#NoMax");
            if (startCounter.HasValue && maxCounter.HasValue)
            {
                int nb = startCounter.Value;

                int max = maxCounter.Value;
                // Counts up to max from max-nb+1, mirroring the removal loop, which walks down
                // from the same maximum.
                for (int j = max - nb + 1; j <= max; j++)
                {
                    AddGSEControl(ln0, ln0Db, cAp, cApDb, j);
                }

                // int.Parse throws FormatException when the stored GOOSE max is not a whole
                // number.
                int maxService = int.Parse(ied.GetServices().GetGOOSE().SclAmax);
                maxService += nb;

                ied.GetServices().GetGOOSE().SclAmax = maxService.ToString();
            }
        }

        /// <summary>
        /// Parks one control block. Its GSE address block, if any, is written to the ConnectedAP
        /// database and removed from its ConnectedAP; then the GSEControl is written to the LN0
        /// database and removed. The GSE is reached through the GSEControl, so that step must come
        /// before the GSEControl is removed.
        /// </summary>
        private static void RemoveGSEControl(LN0 ln0, SclPrivateDb ln0Db, ConnectedAP cAp, SclPrivateDb cApDb, int no)
        {
            string gcbName = BuildGseControlName(no);
            #region publish 
            // implicit test
            GSEControl gcb = ln0.GetGSEControl(gcbName);

            // GetGSEControl is not checked for null here: the caller passes only gcb numbers that
            // exist in LN0.
            GSE gse = gcb.GetGSE();
            if (gse != null)
            {
                cApDb.WriteXml(gcbName, gse.GetXElement());
                gse.GetConnectedAP().RemoveGSE(gse);
            }
            #endregion
            #region subscribe

            // implicit test
            ln0Db.WriteXml(gcbName, gcb.GetXElement());
            ln0.RemoveGSEControl(gcb);
            #endregion
        }

        /// <summary>
        /// Removes up to nb blocks, counting down from the highest gcb number and skipping numbers
        /// that do not exist. It then lowers the GOOSE max by the number actually removed and
        /// records that count and the starting maximum. Example: with gcb05 and gcb04 present and
        /// nb 2, both are removed, GOOSE max 12 becomes 10, and Nb 2 and NoMax 5 are stored.
        /// </summary>
        private static void RemoveLastGSEControlAndUpdateService(IED ied, LN0 ln0, SclPrivateDb ln0Db, ConnectedAP cAp, SclPrivateDb cApDb, int nb)
        {
            int max = GetMaxNoPx34xGSEControl(ln0);
            int counter = 0;
            for (int i = 0; i < nb; i++)
            {
                int j = max - i;
                // The j >= 1 test also covers the no-match case. A max of -1 gives j values of -1
                // and -2, so nothing is removed, Nb 0 and NoMax -1 are stored, and the restore
                // loop later runs zero times.
                if (j >= 1 && ln0.GetGSEControl(BuildGseControlName(j)) != null)
                {
                    RemoveGSEControl(ln0, ln0Db, cAp, cApDb, j);
                    counter++;
                }
            }
            int maxService = int.Parse(ied.GetServices().GetGOOSE().SclAmax);
            maxService -= counter;
            ied.GetServices().GetGOOSE().SclAmax = maxService.ToString();

            // These two counters are all the restore needs to find the same names again. For
            // example, with only gcb05 present, Nb 1 and NoMax 5 lead to gcb05 alone being
            // restored.
            ln0Db.WriteInt(SCL_E_GSEControl + "#Nb", counter);
            ln0Db.WriteInt(SCL_E_GSEControl + "#NoMax", max);

        }

        /// <summary>
        /// Returns null when the IED has no access points. Callers treat this first access point as
        /// the SBUS one.
        /// </summary>
        public static AccessPoint GetFirstAp(IED ied)
        {
            AccessPoint fAp = null;
            if (ied.GetAccessPoints().Count > 0)
            {
                fAp = SclElement.ElementAt(ied.GetAccessPoints(), 0);
            }
            return fAp;
        }
        #region  specific ProcessBus
        /// <summary>
        /// With add false, it parks the last two gcb blocks and the LN0 Inputs in private databases
        /// on LN0 and on the ConnectedAP. With add true, it restores them and then deletes both
        /// databases. The databases are closed before the delete, and they are kept after a backup
        /// because the restore reads them.
        /// </summary>
        private static void PbBackupRestore(IED ied, bool add)
        {
            AccessPoint fAp = TrAp.GetFirstAp(ied);

            // No null checks here: the first access point, its server, the LDevice named by
            // SCL_V_IED_LD and its LN0 must all exist.
            LN0 ln0 = fAp.GetServer().GetLDevice(SCL_V_IED_LD).GetLN0();
            ConnectedAP cAp = fAp.GetConnectedAP();

            SclPrivateDb ln0Db = SclPrivateDb.Open(ln0, PB_DatabaseName);
            SclPrivateDb cApDb = SclPrivateDb.Open(cAp, PB_DatabaseName);
            if (add)
            {
                // px34x all in service
                AddLastGSEControlAndUpdateService(ied, ln0, ln0Db, cAp, cApDb);

                // private database
                AddbPbExpRef(ln0, ln0Db);
            }
            else
            {
                // pxw34x all not in service
                RemoveLastGSEControlAndUpdateService(ied, ln0, ln0Db, cAp, cApDb, 2);

                // private database
                RemovePbExpRef(ln0, ln0Db);
            }
            ln0Db.Close();
            cApDb.Close();
            if (add)
            {
                // All unserialized data are dropped
                SclPrivateDb.Delete(ln0, PB_DatabaseName);
                SclPrivateDb.Delete(cAp, PB_DatabaseName);
            }
        }

        /// <summary>
        /// The backup or restore runs only when IsProcessBusSupported is true; otherwise the IED is
        /// left untouched.
        /// </summary>
        private static void PbUpdate(IED_Px34x ied, bool add)
        {
            if (ied.IsProcessBusSupported())
            {
                TrAp.PbBackupRestore(ied.GetIed(), add);
            }
        }

        #endregion


        /// <summary>
        /// Save the current AP (using cache if public AP is already converted and also save last value to be converted again by the end user for second transformation)
        /// </summary>
        /// <param name="ied"></param>
        /// <param name="apCfg"></param>
        /// <returns></returns>
        public static string SaveCurrentApIfNeeded(IED ied, ApCfg apCfg)
        {
            // For a PBUS configuration, the configured name is returned unchanged. For SBUS, the
            // first access point's name is returned instead and stored on the IED, so that
            // LoadCurrentAp can restore it on import. If the IED has no access point, the
            // configured name is returned and nothing is stored.
            string curAp = apCfg.ApName;
            if (apCfg.ApType == ApType.SBUS)
            {
                // find first one ap to determine which ap should be converted
                AccessPoint ap = TrAp.GetFirstAp(ied);

                if (ap != null)
                {
                    curAp = ap.SclAname;
                    ied.AddOrUpdatePrivate(SCL_V_IED_type_ZallanexSclMngTrSbus, curAp);
                }
            }
            return curAp;
        }

        /// <summary>
        /// Restore the current AP
        /// </summary>
        /// <param name="ied"></param>
        /// <returns>current Name</returns>
        public static string LoadCurrentAp(IED ied)
        {
            Private pr = null;
            // Reading also removes the private, so the saved name is used only once. When nothing
            // was saved, the null result makes Convert skip the rename.
            string curAP = ied.GetPrivate(SCL_V_IED_type_ZallanexSclMngTrSbus, out pr);
            if (pr != null)
            {
                ied.RemovePrivate(pr);
            }
            return curAP;
        }



        /// <summary>
        /// Determine if the first interface is redundant
        /// </summary>
        /// <param name="ied"></param>
        /// <returns></returns>
        public static bool IsPublicInterface1ApOnIEDRed(IED ied)
        {
            // Decided by the IED range alone: LNODE_TYPE counts as redundant, while IED and every
            // other range count as not redundant.
            bool ied1IsRed = false;
            if (ied.IedRange == SCL_IED_RANGE.LNODE_TYPE)
            {
                ied1IsRed = true;
            }
            else if (ied.IedRange == SCL_IED_RANGE.IED)
            {
                ied1IsRed = false;
            }
            return ied1IsRed;
        }
        #endregion

        #region private / internal methods



        /// <summary>
        /// Exchanges a ConnectedAP Private value with the Address P value of the given type, but
        /// only when both exist; otherwise nothing changes. With private B and P A, the P becomes B
        /// and the private becomes A, and a second call restores the first state.
        /// </summary>
        private static bool SwapApPrivateAndP(ConnectedAP ap, string type_private, string type_p)
        {
            bool opok = true;
            Private pr = null;
            string privateValue = ap.GetPrivate(type_private, out pr);
            string pValue = null;

            Address ad = ap.GetAddress();
            P p = null;
            if (ad != null)
            {
                pValue = ad.GetP(type_p, out p);
            }

            if (privateValue != null && pValue != null)
            {
                ad.AddOrUpdateP(type_p, privateValue);
                ap.AddOrUpdatePrivate(type_private, pValue);
            }

            return opok;
        }

        /// <summary>
        /// When this ConnectedAP is the subnet's only member, exchanges the SubNetwork name with
        /// the private value: subnet S1 with private S2 becomes subnet S2 with private S1. On a
        /// shared subnet, the subnet keeps its name and the private becomes that name plus "p", for
        /// example S1p. Returns false when the private or the subnet name is missing.
        /// </summary>
        private static bool SwapSubnet(ConnectedAP cap, string type_private)
        {
            bool opok = true;
            Private pr = null;
            string privateValue = cap.GetPrivate(type_private, out pr);
            if (privateValue != null)
            {
                string subnetValue = cap.GetSubNetwork().SclAname;
                if (subnetValue != null)
                {
                    // special case 
                    if (cap.GetSubNetwork().GetConnectedAPs().Count == 1)
                    {
                        // public AP became public AP
                        cap.GetSubNetwork().SclAname = privateValue;
                        cap.AddOrUpdatePrivate(type_private, subnetValue);
                    }
                    else
                    {
                        cap.AddOrUpdatePrivate(type_private, subnetValue + "p");
                    }
                }
                else
                {
                    opok = false;
                }
            }
            else
            {
                opok = false;
            }

            return opok;
        }

        /// <summary>
        /// Exchanges a GSE private with its Address P value; a missing private is first created
        /// with defaultValue and logged as a warning. When a default D is given, a value equal to D
        /// is never written over a different one. Private D with P X leaves P at X and sets the
        /// private to X. Private Y with P D sets P to Y and keeps the private at Y. Two non-default
        /// values are fully exchanged, as is every pair when defaultValue is null.
        /// </summary>
        private static bool SwapGsePrivateAndP(GSE gse, string type_private, string type_p, string defaultValue = null)
        {
            Private pr = null;
            P p = null;
            bool opok = true;
            string privateValue = gse.GetPrivate(type_private, out pr);
            string pValue = gse.GetAddress().GetP(type_p, out p);
            if (privateValue == null)
            {
                logger.Warn("Transformation::{0}:private {1}", SclOperation.GetAbsoluteXPath(gse.GetXElement()), type_private);
                gse.AddOrUpdatePrivate(type_private, defaultValue);
                privateValue = gse.GetPrivate(type_private, out pr);
            }
            if (privateValue != null && pValue != null)
            {
                // optim check value
                if (privateValue != pValue)
                {

                    // to avoid MAC-xx-xx-xx-xx-xx-xx writings
                    if ((defaultValue == null) || ((defaultValue != null) && ((privateValue != defaultValue) || (pValue == defaultValue))))
                    {
                        gse.GetAddress().AddOrUpdateP(type_p, privateValue);
                    }

                    // to avoid MAC-xx-xx-xx-xx-xx-xx writings
                    if ((defaultValue == null) || ((defaultValue != null) && ((pValue != defaultValue) || (privateValue == defaultValue))))
                    {
                        gse.AddOrUpdatePrivate(type_private, pValue);
                    }
                }
            }
            else
            {
                // Reached when the Address P value is missing or no private value could be
                // obtained. Each missing side is logged as an error and false is returned.
                if (pValue == null)
                {
                    logger.Error("Transformation:{0}:type {1}", SclOperation.GetAbsoluteXPath(gse.GetXElement()), type_p);

                }
                if (privateValue == null)
                {
                    logger.Error("Transformation::{0}:private {1}", SclOperation.GetAbsoluteXPath(gse.GetXElement()), type_private);
                }
                opok = false;
            }


            return opok;
        }

        /// <summary>
        /// Acts only when both publish-enable privates are "1". If the IED redundancy matches apRed
        /// (both redundant or both not), interface 2 is set to "0"; otherwise interface 1 is. For
        /// example, an IED-range IED with a NoRed configuration gets interface 2 disabled. Any
        /// other pair of values is left as it is.
        /// </summary>
        private static bool SetGsePrivateInterface(GSE gse, bool interface1IsRed, ApRed apRed)
        {
            Private pr = null;
            bool opok = false;
            string interface0 = "1";
            string interface1 = "0";
            string val0 = gse.GetPrivate(SCL_V_ConnectedAP_GSE_Private_type_Interface1_Publish_Enable, out pr);
            string val1 = gse.GetPrivate(SCL_V_ConnectedAP_GSE_Private_type_Interface2_Publish_Enable, out pr);
            if (val0 != null && val1 != null)
            {
                if (val0.Equals(interface0) && val1.Equals(interface0))
                {
                    if ((interface1IsRed && apRed == ApRed.Red) || ((!interface1IsRed && apRed == ApRed.NoRed)))
                    {
                        gse.AddOrUpdatePrivate(SCL_V_ConnectedAP_GSE_Private_type_Interface2_Publish_Enable, interface1);
                    }
                    else
                    {
                        gse.AddOrUpdatePrivate(SCL_V_ConnectedAP_GSE_Private_type_Interface1_Publish_Enable, interface1);
                    }
                }
            }
            return opok;
        }

        /// <summary>
        /// Swaps one access point's communication settings through its ConnectedAP. An access point
        /// without a ConnectedAP is logged, and true is returned for it.
        /// </summary>
        public static bool SwitchAPAndPrivateAP(AccessPoint ap, ApCfg apCfg)
        {
            bool opok = true;
            ConnectedAP cap = ap.GetConnectedAP();
            // ied might not exist especially for ProcessBus AP (to be dynamically added at the end of import)
            if (cap != null)
            {
                opok = SwitchConnectedAPAndPrivate(cap, apCfg);
            }
            else
            {
                logger.Error("No associated ConnectedAP for IED:{0},AP:{1}", ap.GetIED().SclAname, ap.SclAname);
            }


            return opok;
        }

        /// <summary>
        /// Swaps the six IP and OSI address values, then the subnet name (only for SBUS or a null
        /// configuration, as used by Swap mode), then MAC, APPID, VLAN and VLAN priority on every
        /// GSE. Each swap runs before its result is combined, so a failure does not skip the swaps
        /// after it; the overall result is true only if all succeed.
        /// </summary>
        private static bool SwitchConnectedAPAndPrivate(ConnectedAP cap, ApCfg apCfg)
        {
            bool opok = true;

            bool opokTest = SwapApPrivateAndP(cap, SCL_V_ConnectedAP_Private_type_2nd_IP, SCL_V_ConnectedAP_AddressP_type_IP);
            opok = opok && opokTest;
            opokTest = SwapApPrivateAndP(cap, SCL_V_ConnectedAP_Private_type_2nd_IP_SUBNET, SCL_V_ConnectedAP_AddressP_type_IP_SUBNET);
            opok = opok && opokTest;
            opokTest = SwapApPrivateAndP(cap, SCL_V_ConnectedAP_Private_2nd_IP_GATEWAY, SCL_V_ConnectedAP_AddressP_IP_GATEWAY);
            opok = opok && opokTest;
            opokTest = SwapApPrivateAndP(cap, SCL_V_ConnectedAP_Private_type_2nd_OSI_PSEL, SCL_V_ConnectedAP_AddressP_type_OSI_PSEL);
            opok = opok && opokTest;
            opokTest = SwapApPrivateAndP(cap, SCL_V_ConnectedAP_Private_type_2nd_OSI_SSEL, SCL_V_ConnectedAP_AddressP_type_OSI_SSEL);
            opok = opok && opokTest;

            opokTest = SwapApPrivateAndP(cap, SCL_V_ConnectedAP_Private_type_2nd_OSI_TSEL, SCL_V_ConnectedAP_AddressP_type_OSI_TSEL);
            opok = opok && opokTest;
            if ((apCfg == null) || apCfg.ApType == ApType.SBUS)
            {
                opokTest = SwapSubnet(cap, SCL_V_ConnectedAP_Private_type_2nd_SUBNET_NAME);
            }
            opok = opok && opokTest;
            foreach (GSE sub in cap.GetGSEs())
            {
                opokTest = SwapGsePrivateAndP(sub, SCL_V_ConnectedAP_GSE_Private_type_MAC_2, SCL_V_ConnectedAP_GSE_AddressP_type_MAC, SCL_DefMac);
                opok = opok && opokTest;
                opokTest = SwapGsePrivateAndP(sub, SCL_V_ConnectedAP_GSE_Private_type_APPID_2, SCL_V_ConnectedAP_GSE_AddressP_type_APPID, SCL_DefAppId);
                opok = opok && opokTest;
                opokTest = SwapGsePrivateAndP(sub, SCL_V_ConnectedAP_GSE_Private_type_VLAN_2, SCL_V_ConnectedAP_GSE_AddressP_type_VLAN, SCL_DefVlan);
                opok = opok && opokTest;
                opokTest = SwapGsePrivateAndP(sub, SCL_V_ConnectedAP_GSE_Private_type_VLAN_PRIORITY_2, SCL_V_ConnectedAP_GSE_AddressP_type_VLAN_PRIORITY, SCL_DefVlanPriority);
                opok = opok && opokTest;
            }

            return opok;
        }

        /// <summary>
        /// Swaps the access point named currentApName and, on success, renames it to newApName when
        /// one is given. Returns false when the name is null or the IED has no access point of that
        /// name.
        /// </summary>
        public static bool Convert(IED ied, SclRoot sclRoot, string currentApName, ApCfg apCfg, string newApName)
        {
            bool opok = false;
            if (currentApName != null)
            {
                AccessPoint ap = ied.GetAccessPoint(currentApName);
                if (ap != null)
                {
                    opok = TrAp.SwitchAPAndPrivateAP(ap, apCfg);

                    if (opok && newApName != null)
                    {
                        ap.SetName(newApName);
                    }
                }
            }
            else
            {
                logger.Error("Transformation : bad ");
            }
            return opok;
        }


        /// <summary>
        /// if redundancy is like  RM2 : 1st interface priority is SBUS(2), while 2nd interface priority is PBUS(0) implies GOOSEs publish interface2(redundant lan) only(for redundancy)
        /// SCL                                     setting  GOOSE publish interface1  REDONLY      GOOSE publish interface2
        /// </summary>
        private static void SetDefaultInterface(ConnectedAP cap, bool interface1IsRed, ApRed apRed)
        {
            // Applies SetGsePrivateInterface to every GSE of the ConnectedAP. ExportAp calls this
            // before any swap and passes the ConnectedAP without a null check.
            foreach (GSE sub in cap.GetGSEs())
            {
                SetGsePrivateInterface(sub, interface1IsRed, apRed);
            }
        }

        /// <summary>
        /// in case of px3x and px4x implementation
        /// </summary>
        /// <param name="ap1"></param>
        /// <returns></returns>
        private static int GetNbGseControl(AccessPoint ap1)
        {
            // Counts GSEControl elements in the SCL namespace at any depth below the access point.
            return ap1.GetXElement().Descendants(ns_scl + SCL_E_GSEControl).Select(el => el).Count();
        }

        /// <summary>
        /// Maps the two modes to LstApCfg rows. SBUS Red gives AP2 and NoRed gives AP1; PBUS Red
        /// gives AP4, NoRed gives AP3 and None gives null. Any other mode on either bus makes the
        /// result false, although a valid half is still filled.
        /// </summary>
        public static bool TryGetCfg(ApMode apModeSbus, ApMode apModePbus, out ApCfg apCfgSbus, out ApCfg apCfgPbus)
        {
            bool opok = true;
            apCfgSbus = null;
            apCfgPbus = null;
            if (apModeSbus == ApMode.ApMode_Red)
            {
                apCfgSbus = LstApCfg.Find(x => ((x.ApType == ApType.SBUS) && (x.ApRed == ApRed.Red)));
            }
            else if (apModeSbus == ApMode.ApMode_NoRed)
            {
                apCfgSbus = LstApCfg.Find(x => ((x.ApType == ApType.SBUS) && (x.ApRed == ApRed.NoRed)));
            }
            else
            {
                opok = false;
            }


            if (apModePbus == ApMode.ApMode_Red)
            {
                apCfgPbus = LstApCfg.Find(x => ((x.ApType == ApType.PBUS) && (x.ApRed == ApRed.Red)));
            }
            else if (apModePbus == ApMode.ApMode_NoRed)
            {
                apCfgPbus = LstApCfg.Find(x => ((x.ApType == ApType.PBUS) && (x.ApRed == ApRed.NoRed)));

            }
            else if (apModePbus == ApMode.ApMode_None)
            {
                apCfgPbus = null;
            }
            else
            {
                opok = false;
            }

            return opok;
        }
        /// <summary>
        /// as explained "SUBNETWORKING of redundant IEDs"
        /// there is 2 AP each is mapped to a SubNetwork as described in the whitepaper
        /// </summary>
        public class Px34xAp : SclMngTBase
        {

            public Px34xAp() : base()
            {
                // The plugin identity is assembled from reference, version and key parts and is
                // registered for both update origins.
                var mapId = SclTransformationPluginReference.Build(34, 1);
                var versionId = SclTransformationPluginVersion.Build(1, 1);
                var keyId = SclTransformationPluginKey.Build(mapId, versionId);
                SclTransformationPluginId_ = SclTransformationUpdatePluginId.Build(keyId, SCL_TRANSFORMATION_UPDATE_ORIGIN.BOTH, "Px34xAp", "Manage additional AccessPoints for Px3x and Px4x");
            }
            // Applicable for all =
            private static readonly string ParamNameSbusAp = "SbusAp";
            /// <summary>
            /// Parameter keys and accepted values. DecodeParameter compares them with ==, so
            /// matching is exact and case-sensitive.
            /// </summary>
            private static readonly string ParamNamePbusAp = "PbusAp";
            private static readonly string ParamRed = "Red";
            private static readonly string ParamNoRed = "NoRed";
            private static readonly string ParamBoth = "Both";
            private static readonly string ParamNone = "None";
            private static readonly string ParamSwap = "Swap";


            /// <summary>
            /// Decodes the parameters and, for SCL schema versions below Ed2, rejects Both on
            /// either bus.
            /// </summary>
            private bool ValidateParameters(SclTransformationParameterS param, out ApMode sbusAp, out ApMode pbusAp, SclSchemaVersion sclVersion)
            {
                bool opok = false;
                if (DecodeParameter(param, out sbusAp, out pbusAp))
                {
                    opok = true;
                    if (sclVersion < SclSchemaVersion.SclSchemeVersionEd2)
                    {
                        if (sbusAp == ApMode.ApMode_Both)
                        {
                            opok = false;
                            //SBusAp:Both not supported from PX357/99.107/ED1
                        }
                        if (pbusAp == ApMode.ApMode_Both)
                        {
                            opok = false;
                            //PBusAp:Both not supported from PX357/99.107/ED1
                        }
                    }
                }
                return opok;
            }


            /// <summary>
            /// Undoes ExportWithProcessBus. The IED and SBUS Services are merged back into one IED
            /// block, and SBUS then PBUS are converted back. On success, every GSE of the PBUS
            /// ConnectedAP moves to the SBUS one; then the PBUS ConnectedAP, its subnet if now
            /// empty, and the PBUS access point are removed. Returns false without changes when
            /// either access point or ConnectedAP is missing.
            /// </summary>
            private bool ImportWithProcessBus(IED_Px34x ied_Px34x, ApCfg apCfgSbus, ApCfg apCfgPbus, SclRoot sclRoot)
            {

                bool opok = false;
                IED ied = ied_Px34x.GetIed();
                // Both access points are looked up by the configuration names, which are the names
                // that export gave them.
                AccessPoint apPbus = ied.GetAccessPoint(apCfgPbus.ApName);
                AccessPoint apSbus = ied.GetAccessPoint(apCfgSbus.ApName);
                if (apPbus != null && apSbus != null)
                {
                    ConnectedAP cAPSbus = apSbus.GetConnectedAP();
                    ConnectedAP cAPPbus = apPbus.GetConnectedAP();
                    if (cAPSbus != null && cAPPbus != null)
                    {
                        SubNetwork subnetworkPbus = cAPPbus.GetSubNetwork();
                        SubNetwork subnetworkSbus = cAPSbus.GetSubNetwork();

                        // Runs before the conversions, whatever their outcome. A null
                        // configuration from missing limits leaves the IED Services as they were.
                        TrAp.ServicesCfg.CreateServicesInternal(ied, ied.GetServices(), apSbus.GetServices(), apPbus.GetServices());

                        // SBUS is converted before PBUS; if the SBUS import fails, the PBUS access
                        // point and its GSEs stay in place.
                        opok = ImportAp(ied_Px34x.GetIed(), apCfgSbus, sclRoot);
                        if (opok)
                        {
                            opok = ImportAp(ied_Px34x.GetIed(), apCfgPbus, sclRoot);
                            if (opok)
                            {
                                // restore gse management
                                foreach (GSE gse in cAPPbus.GetGSEs())
                                {
                                    cAPSbus.AddGSE(gse.GetXElement());
                                    cAPPbus.RemoveGSE(gse);
                                }


                                subnetworkPbus.RemoveConnectedAP(cAPPbus);
                                // The PBUS subnet is removed only when no other child remains in
                                // it.
                                if (subnetworkPbus.NbChildren() == 0)
                                {
                                    ied.GetSCL().GetCommunication().RemoveSubNetwork(subnetworkPbus);
                                }
                                ied.RemoveAccessPoint(apPbus);
                            }
                        }
                    }
                }

                return opok;
            }

            /// <summary>
            /// Builds the second access point. A new PBUS access point and a new SubNetwork named
            /// PBUS with its ConnectedAP are added. GSEs whose process-bus publishing private is
            /// "true" move from the first access point to the new one. Both access points are then
            /// converted, and the Services are split across IED, SBUS and PBUS.
            /// </summary>
            private bool ExportWithProcessBus(IED_Px34x ied_Px34x, ApCfg apCfgSbus, ApCfg apCfgPbus, SclRoot sclRoot)
            {

                bool opok = false;
                IED ied = ied_Px34x.GetIed();

                Private pr = null;
                // Looks up the PBUS row with the same redundancy as apCfgPbus; in LstApCfg that is
                // the same row, so the name equals apCfgPbus.ApName.
                AccessPoint apPbus = ied.AddAccessPoint(TrAp.LstApCfg.Find(x => ((x.ApType == TrAp.ApType.PBUS) && (x.ApRed == apCfgPbus.ApRed))).ApName, "false", "false", "IEC61850 ProcessBus Interface");
                ConnectedAP cAPPbus = ied.GetSCL().GetCommunication().AddSubNetwork("PBUS").AddConnectedAP(apPbus);

                AccessPoint apSbus = GetFirstAp(ied);
                ConnectedAP cAPSbus = apSbus.GetConnectedAP();


                apPbus.BuildExtension();
                foreach (GSE gse in cAPSbus.GetGSEs())
                {
                    // recover new private to select gse for processbus
                    string value = gse.GetPrivate(SCL_V_ConnectedAP_GSE_Private_type_GOOSE_Publishing_PB, out pr);
                    // Only the exact lowercase text "true" selects a GSE.
                    if (!String.IsNullOrEmpty(value) && value.Equals("true"))
                    {
                        // clone the gse element to be not altered by backup/restore
                        XElement el = new XElement(gse.GetXElement());

                        cAPPbus.AddGSE(el);
                        cAPSbus.RemoveGSE(gse);
                    }
                }

                opok = ExportAp(ied_Px34x.GetIed(), apCfgSbus, sclRoot);
                if (opok)
                {
                    apSbus = GetFirstAp(ied);
                    apPbus.AddServerAt(apSbus);
                    opok = ExportAp(ied_Px34x.GetIed(), apCfgPbus, sclRoot);
                    if (opok)
                    {
                        // Order matters: the two access point calls read the IED Services, which
                        // the last call then replaces with the reduced form.
                        TrAp.ServicesCfg.CreateServicesPbus(apPbus, ied.GetServices());
                        TrAp.ServicesCfg.CreateServicesSbus(apSbus, ied.GetServices());
                        TrAp.ServicesCfg.CreateServicesIed(ied, ied.GetServices());
                    }
                }

                return opok;
            }

            /// <summary>
            /// Takes the process-bus path only when a PBUS configuration exists and the IED
            /// supports a process bus. Otherwise only the SBUS access point is converted, and on
            /// success PbUpdate restores the parked process-bus blocks.
            /// </summary>
            private bool Import(IED ied, TrAp.ApCfg sbusApCfg, TrAp.ApCfg pbusApCfg)
            {
                bool opok = true;
                SclRoot sclRoot = ied.GetSCL().GetRoot();

                IED_Px34x ied_Px34x = new IED_Px34x(ied);
                if (pbusApCfg != null && ied_Px34x.IsProcessBusSupported())
                {
                    opok = this.ImportWithProcessBus(ied_Px34x, sbusApCfg, pbusApCfg, sclRoot);
                }
                else
                {
                    opok = ImportAp(ied, sbusApCfg, sclRoot);
                    if (opok)
                    {
                        TrAp.PbUpdate(ied_Px34x, true);
                    }
                }

                return opok;
            }

            /// <summary>
            /// Reverse conversion of one access point; for SBUS, the name saved at export is read,
            /// removed and used as the new name. A conversion runs only when the configuration's
            /// redundancy differs from what the IED range implies: a Red configuration on a
            /// non-LNODE_TYPE range, or a NoRed configuration on LNODE_TYPE. Otherwise it returns
            /// true and changes nothing.
            /// </summary>
            private bool ImportAp(IED ied, ApCfg apCfg, SclRoot sclRoot)
            {
                bool opok = true;
                string curAp = null;
                if (apCfg.ApType == ApType.SBUS)
                {
                    curAp = TrAp.LoadCurrentAp(ied);
                }

                if (apCfg.ApRed == ApRed.Red)
                {
                    if (!TrAp.IsPublicInterface1ApOnIEDRed(ied))
                    {
                        opok = TrAp.Convert(ied, sclRoot, apCfg.ApName, apCfg, curAp);
                    }
                }
                else
                {
                    if (TrAp.IsPublicInterface1ApOnIEDRed(ied))
                    {
                        opok = TrAp.Convert(ied, sclRoot, apCfg.ApName, apCfg, curAp);
                    }
                }

                return opok;
            }

            /// <summary>
            /// Export-side conversion of one access point. It uses the access point with the
            /// configured name, or the first one if none has that name. GSE publish interfaces are
            /// set first; then, under the same redundancy rule as ImportAp, the access point is
            /// swapped and renamed to the configured name.
            /// </summary>
            private bool ExportAp(IED ied, ApCfg apCfg, SclRoot sclRoot)
            {
                bool opok = true;
                // find x.name ==  apCfg.ApName
                AccessPoint apCur = ied.GetAccessPoints().FirstOrDefault(x => x.SclAname == apCfg.ApName);
                // if apCfg.ApName not found get it from the first AP
                if (apCur == null)
                {
                    apCur = TrAp.GetFirstAp(ied);
                }

                // The result of GetConnectedAP is used directly, so the chosen access point must
                // have a ConnectedAP here.
                TrAp.SetDefaultInterface(apCur.GetConnectedAP(), TrAp.IsPublicInterface1ApOnIEDRed(ied), apCfg.ApRed);

                if (apCfg.ApRed == ApRed.Red)
                {
                    if (!TrAp.IsPublicInterface1ApOnIEDRed(ied))
                    {
                        // Example: first access point S1 on an IED-range IED with SBUS Red. S1 is
                        // stored, swapped and renamed AP2. ImportAp later finds AP2, swaps it back
                        // and renames it S1.
                        opok = TrAp.Convert(ied, sclRoot, TrAp.SaveCurrentApIfNeeded(ied, apCfg), apCfg, apCfg.ApName);
                    }
                }
                else
                {
                    if (TrAp.IsPublicInterface1ApOnIEDRed(ied))
                    {
                        opok = TrAp.Convert(ied, sclRoot, TrAp.SaveCurrentApIfNeeded(ied, apCfg), apCfg, apCfg.ApName);
                    }
                }
                return opok;
            }
            /// <summary>
            /// Mirror of Import: without the process-bus path, the last two gcb blocks and the LN0
            /// Inputs are parked first, and the SBUS access point is converted after that.
            /// </summary>
            private bool Export(IED ied, TrAp.ApCfg sbusApCfg, TrAp.ApCfg pbusApCfg)
            {
                bool opok = false;
                SclRoot sclRoot = ied.GetSCL().GetRoot();

                IED_Px34x ied_Px34x = new IED_Px34x(ied);
                if (pbusApCfg != null && ied_Px34x.IsProcessBusSupported())
                {
                    opok = this.ExportWithProcessBus(ied_Px34x, sbusApCfg, pbusApCfg, sclRoot);
                }
                else
                {
                    // Runs before ExportAp, and its outcome does not affect the returned result.
                    TrAp.PbUpdate(ied_Px34x, false);
                    opok = ExportAp(ied, sbusApCfg, sclRoot);
                }

                return opok;
            }

            /// <summary>
            /// Defaults are NoRed for SBUS and None for PBUS. A null parameter set, a missing
            /// SbusAp, or any unknown value gives false. SbusAp accepts NoRed, Red, Both or Swap;
            /// PbusAp accepts NoRed, Red, None or no value. For example, SbusAp=Red alone decodes
            /// to Red and None.
            /// </summary>
            private bool DecodeParameter(SclTransformationParameterS param, out ApMode sbusAp, out ApMode pbusAp)
            {
                bool opok = true;
                sbusAp = ApMode.ApMode_NoRed;
                pbusAp = ApMode.ApMode_None;
                if (param == null)
                {
                    opok = false;
                }
                else
                {
                    if (param.GetValue(ParamNameSbusAp) == ParamNoRed)
                    {
                        sbusAp = ApMode.ApMode_NoRed;
                    }
                    else if (param.GetValue(ParamNameSbusAp) == ParamRed)
                    {
                        sbusAp = ApMode.ApMode_Red;
                    }
                    else if (param.GetValue(ParamNameSbusAp) == ParamBoth)
                    {
                        sbusAp = ApMode.ApMode_Both;
                    }
                    else if (param.GetValue(ParamNameSbusAp) == ParamSwap)
                    {
                        sbusAp = ApMode.ApMode_Swap;
                    }
                    else
                    {
                        opok = false;
                        // syntax error in parameters
                    }

                    if (param.GetValue(ParamNamePbusAp) == ParamNoRed)
                    {
                        pbusAp = ApMode.ApMode_NoRed;
                    }
                    else if (param.GetValue(ParamNamePbusAp) == ParamRed)
                    {
                        pbusAp = ApMode.ApMode_Red;
                    }
                    else if (param.GetValue(ParamNamePbusAp) == ParamNone)
                    {
                        pbusAp = ApMode.ApMode_None;
                    }
                    else if (param.GetValue(ParamNamePbusAp) == null)
                    {
                        pbusAp = ApMode.ApMode_None;
                    }
                    else
                    {
                        opok = false;
                        // syntax error in parameters
                    }
                }
                return opok;
            }

            /// <summary>
            /// Checks only the syntax; the schema restriction on Both is applied later, in
            /// TransformationUpdate.
            /// </summary>
            public override bool ValidateParameterS(SclTransformationParameterS parameters)
            {
                ApMode sbusAp = ApMode.ApMode_NoRed;
                ApMode pbusAp = ApMode.ApMode_None;
                return DecodeParameter(parameters, out sbusAp, out pbusAp);
            }

            /// <summary>
            /// Bad parameters are logged and reported as success so that later transformations
            /// still run. Swap mode swaps the first access point with a null configuration, and
            /// because TryGetCfg rejects Swap, that swap's result is what is returned. Otherwise a
            /// normalised SCD origin exports, and an original SCD origin imports only for an SCD
            /// root; a non-SCD original returns true unchanged. Any other origin leaves false.
            /// </summary>
            public override bool TransformationUpdate(IED ied, SCL_TRANSFORMATION_UPDATE_ORIGIN origin, out bool useReverseTransformation, SclTransformationParameterS param = null)
            {
                bool opok = false;
                useReverseTransformation = false;
                ApMode sbusAp = ApMode.ApMode_NoRed;
                ApMode pbusAp = ApMode.ApMode_None;

                SclRoot sclRoot = ied.GetSCL().GetRoot();
                ApCfg sbusApCfg = null;
                ApCfg pbusApCfg = null;
                if (ValidateParameters(param, out sbusAp, out pbusAp, ied.GetRoot().GetSchemaVersion()))
                {
                    bool cfgOk = TryGetCfg(sbusAp, pbusAp, out sbusApCfg, out pbusApCfg);
                    if (sbusAp == ApMode.ApMode_Swap)
                    {
                        opok = TrAp.SwitchAPAndPrivateAP(ied.GetAccessPoints().First(), null);
                    }

                    if (cfgOk)
                    {

                        if (origin == SCL_TRANSFORMATION_UPDATE_ORIGIN.NORMALISED_SCD)
                        {
                            // read same section as SCD, write corresponding AP
                            opok = Export(ied, sbusApCfg, pbusApCfg);
                            useReverseTransformation = false;
                        }
                        else if (origin == SCL_TRANSFORMATION_UPDATE_ORIGIN.ORIGINAL_SCD)
                        {
                            // read AP==> SCD section and write in Normalised Scd 
                            if (ied.GetSCL().GetRoot().IsScd() || sbusAp == ApMode.ApMode_Swap)
                            {
                                opok = Import(ied, sbusApCfg, pbusApCfg);
                            }
                            else
                            {
                                opok = true;
                                // do not re-import private AP in any SCL object
                            }
                        }
                    }

                }
                else
                {
                    TrAp.logger.Warn("Transformation skipped : bad parameters {0}", param);
                    // avoid to stop when using more than one transformation
                    opok = true;
                }
                return opok;
            }



            /// <summary>
            /// Applies only when the schema-version and IED-range checks pass, IsApManaged accepts
            /// the IED, and the category is NORMALISED_SCD.
            /// </summary>
            public override bool CanApplyTransformationUpdate(IED ied, SCL_TRANSFORMATION_CAT transformationCat)
            {
                bool opok = false;
                opok = PluginUtility.CheckSclSchemaVersion(ied, SclSchemaVersion.SclSchemeVersionEd1);
                if (opok)
                {
                    opok = PluginUtility.CheckIedRange(ied, SCL_IED_RANGE.LNODE_TYPE, SCL_IED_RANGE.IED);
                    if (opok)
                    {
                        opok = IsApManaged(ied);
                        if (opok)
                        {
                            if (transformationCat != SCL_TRANSFORMATION_CAT.NORMALISED_SCD)
                            {
                                opok = false;
                            }
                            else
                            {
                                opok = true;
                            }
                        }
                    }
                }

                return opok;
            }


            /// <summary>
            /// Keeps digits, turns punctuation into dots and drops everything else, then parses the
            /// result. v3_2 becomes 3.2, but 2.1+3 becomes 2.13 because '+' is a math symbol rather
            /// than punctuation, and 2.1-b becomes "2.1.", which fails. A single number such as 2
            /// also fails, since Version needs at least two parts; every failure returns null.
            /// </summary>
            private Version CleanVersionStr(string version)
            {
                StringBuilder sb = new StringBuilder();
                Version ret_ver = null;
                // remove + xx
                foreach (Char ch in version)
                {
                    if (Char.IsDigit(ch))
                    {
                        sb.Append(ch);
                    }
                    else if (Char.IsPunctuation(ch))
                    {
                        sb.Append('.');
                    }
                }
                if (sb.Length > 0)
                {
                    Version test = new Version();
                    if (Version.TryParse(sb.ToString(), out test))
                    {
                        ret_ver = test;
                    }
                }
                return ret_ver;
            }
            /// <summary>
            /// SCL files of Ed2 or later are always accepted. Older ones need the version private
            /// to parse to a version above 2.0: 2.1 and 3.0 pass, 2.0 and 1.9 do not, and a version
            /// that is missing or cannot be parsed is rejected.
            /// </summary>
            private bool IsApManaged(IED ied)
            {
                bool opok = false;
                if (PluginUtility.CheckSclSchemaVersion(ied, SclSchemaVersion.SclSchemeVersionEd2))
                {
                    opok = true;
                    // all editions are supported for ed2
                }
                else
                {
                    Private pr = null;
                    string version2Parse = ied.GetPrivate(SCL_V_IED_type_FennoZa_MCLVersion, out pr);
                    // A missing private gives null here and is treated as unsupported.
                    Version privateVersionData = version2Parse == null ? null : CleanVersionStr(version2Parse);
                    if (privateVersionData != null)
                    {
                        // support only PXD::2.0 and above
                        if (privateVersionData.Major > 2 || (privateVersionData.Major == 2 && privateVersionData.Minor > 0))
                        {
                            opok = true;
                        }
                    }
                }
                return opok;
            }



        }
    }
    #endregion
}
