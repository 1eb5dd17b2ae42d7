/*
 * Adds GOOSE publishing configuration to an IED's SCL model by generating GSE address entries and
 * matching GSEControl blocks from fixed XML templates, then parsing and inserting them.
 * BuildGSEControl drives the flow. It places the GSE entries under the IED's first connected
 * access point and the control blocks under LN0 of the system logical device. Entries are numbered
 * from 1, and the same number ties each GSE to its GSEControl through the gcbNN name.
 */
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class GoosePublishing_Px4x
    {
        private IED Ied;
        private IED_Px34x Ied_Px34x;

        /// <summary>
        /// Placeholders: {0} is the logical device instance and {1:00} is the block number padded
        /// to two digits, so number 3 gives cbName gcb03. The element declares no namespace, so it
        /// takes the SCL default namespace from the wrapper it is appended into.
        /// </summary>
        private static string xmlGse = @"
        <GSE ldInst=""{0}"" cbName=""gcb{1:00}"">
					<Private type=""GOOSE Repeat Transmission Increment"">900</Private>				
					<Private type=""MAC-2"">01-0C-CD-01-00-00</Private>				
					<Private type=""APPID-2"">0000</Private>				
					<Private type=""VLAN-2"">000</Private>				
					<Private type=""VLAN-PRIORITY-2"">4</Private>				
					<Private type=""Interface1-Publish-Enable"">1</Private>				
					<Private type=""Interface2-Publish-Enable"">0</Private>				
					<Address>
						<P type=""MAC-Address"">01-0C-CD-01-00-00</P>					
						<P type=""APPID"">0000</P>					
						<P type=""VLAN-ID"">000</P>					
						<P type=""VLAN-PRIORITY"">4</P>
					</Address>				
					<MinTime unit=""s"" multiplier=""m"">10</MinTime>				
					<MaxTime unit=""s"" multiplier=""m"">1000</MaxTime>
				</GSE>
            ";

        /// <summary>
        /// Same as xmlGseControl plus a Private element carrying an OriginalPN record. {0} receives
        /// Ied.SclAname as the appID prefix, and desc uses the unpadded number, so 3 gives name
        /// gcb03 but "Control Block 3".
        /// </summary>
        private static string xmlGseControlWithFpn = @"
        <GSEControl name=""gcb{1:00}"" type=""GOOSE"" appID=""{0}System/LLN0$GO$gcb{1:00}"" confRev=""0"" desc=""System Logical Device GOOSE Control Block {1}"" fixedOffs=""false"">
		    <Private type=""JaldeMex-FennoZa-OriginalPN"">
		        <FennoZa:OriginalPN xmlns:FennoZa=""http://www.jaldemex.com/FennoZa/XMLSchema"" oriName=""gcb{1:00}"" oriPath=""System/LLN0""/>
		    </Private>
		    <Private type=""oriName"">gcb{1:00}</Private>						
		    <Private type=""oriGoID"">System/LLN0$GO$gcb{1:00}</Private>
		</GSEControl>
         ";

        private static string xmlGseControl = @"
        <GSEControl name=""gcb{1:00}"" type=""GOOSE"" appID=""{0}System/LLN0$GO$gcb{1:00}"" confRev=""0"" desc=""System Logical Device GOOSE Control Block {1}"" fixedOffs=""false"">
		    <Private type=""oriName"">gcb{1:00}</Private>						
		    <Private type=""oriGoID"">System/LLN0$GO$gcb{1:00}</Private>
		</GSEControl>
         ";

        private void FormatGse(StringBuilder sb, LDevice ld, int no)
        {
            sb.Append(
                    string.Format(xmlGse,
                        ld.SclAinst,
                        no));
        }

        private void FormatGseControl(StringBuilder sb, int no)
        {
            string sXml = xmlGseControl;
            string fpn = null;
            // A true result from IsFpnSupported switches to the template that carries the extra
            // OriginalPN Private element.
            if (Ied_Px34x.IsFpnSupported(out fpn)) {
                sXml = xmlGseControlWithFpn;            
            }
            string sElt = string.Format(sXml,
                Ied.SclAname,
                no);
            sb.Append(sElt);
        }

        public GoosePublishing_Px4x(IED_Px34x ied)
        {
            Ied_Px34x = ied;
            // Ied is read once here and later supplies the IED name used as the appID prefix.
            Ied = Ied_Px34x.GetIed();
        }

        private string FormatGSE(LDevice ld, uint nb)
        {
            StringBuilder sb = new StringBuilder();

            // The wrapper supplies the SCL default namespace, so the namespace-less GSE templates
            // parse in that namespace.
            sb.Append("<ConnectedAP xmlns=\"http://www.iec.ch/61850/2003/SCL\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">");
            // Numbers run from 1 to nb inclusive. When nb is 0, the result is an empty wrapper and
            // no GSE is added.
            for (int i = 1; i <= nb; i++)
            {
                FormatGse(sb, ld, i);
            }
            sb.Append("</ConnectedAP>");

            return sb.ToString();
        }

        private string FormatGSEControl(LDevice ld, uint nb)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("<LN0 xmlns=\"http://www.iec.ch/61850/2003/SCL\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">");

            for (int i = 1; i <= nb; i++)
            {
                FormatGseControl(sb, i);
            }

            sb.Append("</LN0>");

            return sb.ToString();
        }

        private void AddGse(ConnectedAP cap, string gsexml)
        {
            // LoadAndCreateList is given the parsed wrapper root and cap, and returns one GSE
            // object per child element. Each object is then inserted into cap through its
            // XElement.
            var ggg = GSE.LoadAndCreateList(XDocument.Parse(gsexml).Root, cap);
            foreach (GSE gse in ggg)
            {
                cap.AddGSE(gse.GetXElement(), null, SclElement.SclPosition.After, null);
            }
        }

        private void AddGseControl(LN0 ln0, string gsecontrol)
        {
            var ggg = GSEControl.LoadAndCreateList(XDocument.Parse(gsecontrol).Root, ln0);
            foreach (GSEControl ctrl in ggg)
            {
                ln0.AddGSEControl(ctrl.GetXElement(), null, SclElement.SclPosition.After, null);
            }
        }

        internal bool BuildGSEControl(uint nb)
        {
            LDevice ld = Ied_Px34x.GetSystemLDevice();

            // Gse
            string gsexml = FormatGSE(Ied_Px34x.GetSystemLDevice(), nb);
            AddGse(Ied_Px34x.GetFirstConnectAp(), gsexml);

            // GSEControl
            string gsecontrol = FormatGSEControl(ld, nb);
            // GSE entries go in before the control blocks. Both use the same nb, so gcb01 to gcbNN
            // match one to one. The method returns true on every path that reaches the end.
            AddGseControl(ld.GetLN0(), gsecontrol);

            return true;
        }
    }
}
