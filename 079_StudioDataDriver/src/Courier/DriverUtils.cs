using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Protocol, feature, folder type and file filter values of the Courier driver. A feature is
    /// the folder type whose files it serves, as the relay type collections' FeatureId tells.
    /// </summary>
    public static class DriverUtils
    {
        public static class Driver
        {
            public const int CourierProtocol = (int)ProtocolTypeEnum.Courier;
            public const int IEC60870_5_103Protocol = (int)ProtocolTypeEnum.IEC103;
            public const int VDEW3Protocol = (int)ProtocolTypeEnum.IEC103;
            /// <summary>
            /// Device types of the MTE Px family (P followed by digits).
            /// </summary>
            public const string MtePxTypeFamilyMask = @"^P\d";
        }

        public static class FileFolder
        {
            public const int CourierSET = (int)FileFolderEnum.CourierSet;
            public const int CourierCFG = (int)FileFolderEnum.CourierCfg;
            public const int CourierEVT = (int)FileFolderEnum.CourierEvt;
            public const int CourierPSL = (int)FileFolderEnum.CourierPsl;
            public const int CourierMTE = (int)FileFolderEnum.CourierMte;
            public const int CourierDNP = (int)FileFolderEnum.CourierDnp;
            public const int BinaryPslCourier = (int)FileFolderEnum.BinaryPslCourier;
            public const int BinaryMclCourier = (int)FileFolderEnum.BinaryMclCourier;
            public const int BinaryCidCourier = (int)FileFolderEnum.BinaryCidCourier;
            public const int BinaryCourier = (int)FileFolderEnum.MenuTemplates;
            public const int ReadoutCourier = (int)FileFolderEnum.ReadoutCourier;
        }

        public static class Feature
        {
            public const int CourierSet = FileFolder.CourierSET;
            public const int CourierCfg = FileFolder.CourierCFG;
            public const int CourierEvt = FileFolder.CourierEVT;
            public const int CourierPSL = FileFolder.CourierPSL;
            public const int CourierMTE = FileFolder.CourierMTE;
            public const int CourierDNP = FileFolder.CourierDNP;
            public const int CourierReadout = FileFolder.ReadoutCourier;
            public const int BinaryPslCourier = FileFolder.BinaryPslCourier;
            public const int BinaryMclCourier = FileFolder.BinaryMclCourier;
            public const int BinaryCidCourier = FileFolder.BinaryCidCourier;
        }

        public static class FileExtension
        {
            public const string Set = "*.set";
            public const string Cfg = "*.cfg";
            public const string Evt = "*.evt;*.eve";
            public const string Psl = "*.psl";
            public const string Mte = "*.mte";
            public const string Lng = "*.lng";
            public const string Dnp = "*.dnp";
            public const string Mcl = "*.mcl";
            public const string Cid = "*.cid";
            public const string Rdt = "*.rdt";
            public const string Rdt2 = "*.csv";
        }
    }
}
