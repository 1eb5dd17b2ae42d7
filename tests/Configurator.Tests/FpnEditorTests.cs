using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using FPN_Editor;
using FPNDataTypes;
using FPNLib;
using Xunit;

namespace Configurator.Tests
{
    public class FpnEditorTests : IDisposable
    {
        private readonly string mFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        private const string Templates = @"
  <DataTypeTemplates>
    <LNodeType id=""LLN0_T"" lnClass=""LLN0""><DO name=""Mod"" type=""INC_T"" /><DO name=""Beh"" type=""INS_T"" /></LNodeType>
    <LNodeType id=""LPHD_T"" lnClass=""LPHD""><DO name=""PhyHealth"" type=""INS_T"" /></LNodeType>
    <LNodeType id=""PTOC_T"" lnClass=""PTOC""><DO name=""Op"" type=""ACT_T"" /><DO name=""Str"" type=""ACD_T"" /></LNodeType>
    <DOType id=""INC_T"" cdc=""INC""><DA name=""stVal"" bType=""INT32"" fc=""ST"" /></DOType>
    <DOType id=""INS_T"" cdc=""INS""><DA name=""stVal"" bType=""INT32"" fc=""ST"" /></DOType>
    <DOType id=""ACT_T"" cdc=""ACT""><DA name=""general"" bType=""BOOLEAN"" fc=""ST"" /></DOType>
    <DOType id=""ACD_T"" cdc=""ACD""><DA name=""general"" bType=""BOOLEAN"" fc=""ST"" /></DOType>
  </DataTypeTemplates>";

        internal static string Ied(string name, string type, string ldInst, int ptocCount)
        {
            string lns = string.Concat(Enumerable.Range(1, ptocCount).Select(i => string.Format(@"<LN lnClass=""PTOC"" inst=""{0}"" lnType=""PTOC_T"" prefix="""" />", i)));
            return string.Format(@"
  <IED name=""{0}"" type=""{1}"" manufacturer=""Zallanex"" configVersion=""1.0"">
    <Services><DynAssociation /><GetDirectory /><ConfDataSet max=""10"" maxAttributes=""50"" /></Services>
    <AccessPoint name=""AP1""><Server><Authentication />
      <LDevice inst=""{2}"">
        <LN0 lnClass=""LLN0"" inst="""" lnType=""LLN0_T"" />
        <LN lnClass=""LPHD"" inst=""1"" lnType=""LPHD_T"" prefix="""" />
        {3}
      </LDevice>
    </Server></AccessPoint>
  </IED>", name, type, ldInst, lns);
        }

        internal static string Scl(string body)
        {
            return @"<?xml version=""1.0"" encoding=""utf-8""?>
<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"" version=""2007"" revision=""B"">
  <Header id=""Test"" version=""1"" revision=""A"" />" + body + Templates + @"
</SCL>";
        }

        public FpnEditorTests()
        {
            Directory.CreateDirectory(mFolder);
            IEC61850_IED_Configurator.SettingsPropertyProxy.Settings = Settings.Default;
        }

        public void Dispose()
        {
            Directory.Delete(mFolder, true);
        }

        [Fact]
        public void MapsComparesSavesAndReopensAnFpnProject()
        {
            string scd = Path.Combine(mFolder, "station.scd");
            string icd = Path.Combine(mFolder, "relay.icd");
            File.WriteAllText(scd, Scl(Ied("VIRT1", "VirtualRelay", "PROT", 1)));
            File.WriteAllText(icd, Scl(Ied("TEMPLATE", "P14D", "System", 2)));

            using (frmMain main = new frmMain())
            {
                main.Show();
                frmFpnView view = new frmFpnView(icd, scd, "VIRT1", "P14D");
                Assert.True(string.IsNullOrEmpty(view.ErrorMessage), view.ErrorMessage);
                view.MdiParent = main;
                view.LoadMapView();
                view.Show();

                // The mapping is made between data objects: the virtual PTOC's Op onto the physical PTOC1's Op.
                TreeNode virtualPtoc = Find(view.VirtualTree.Nodes, IsPtocOp);
                TreeNode physicalPtoc = Find(view.PhysicalTree.Nodes, IsPtocOp);
                Assert.NotNull(virtualPtoc);
                Assert.NotNull(physicalPtoc);
                Assert.False(((cFPNMapNode)virtualPtoc.Tag).IsMapped);

                view.VirtualTree.SelectedNode = virtualPtoc;
                view.PhysicalTree.SelectedNode = physicalPtoc;
                view.MapSelected();
                TreeNode mapped = Find(view.VirtualTree.Nodes, IsPtocOp);
                Assert.True(((cFPNMapNode)mapped.Tag).IsMapped);

                StructFPNCompatibilitySummary summary = view.GetCompatibilitySummary();
                Assert.Equal(0u, summary.NumberOfUnsupportedLnClasses);
                view.LoadCompareView();
                Assert.NotEmpty(view.VirtualTree.Nodes.Cast<TreeNode>());

                string project = Path.Combine(mFolder, "bay1.fpn");
                view.SaveProject(project);
                Assert.True(File.Exists(project));
                view.Close();

                frmFpnView reopened = main.OpenProject(project);
                Assert.NotNull(reopened);
                TreeNode again = Find(reopened.VirtualTree.Nodes, IsPtocOp);
                Assert.True(((cFPNMapNode)again.Tag).IsMapped);
            }
        }

        [Fact]
        public void OpensAProjectWhoseVirtualIedHasNoServices()
        {
            string scd = Path.Combine(mFolder, "station.scd");
            string icd = Path.Combine(mFolder, "relay.icd");
            File.WriteAllText(scd, Scl(Ied("VIRT1", "VirtualRelay", "PROT", 1).Replace(@"<Services><DynAssociation /><GetDirectory /><ConfDataSet max=""10"" maxAttributes=""50"" /></Services>", "")));
            File.WriteAllText(icd, Scl(Ied("TEMPLATE", "P14D", "System", 2)));

            using (frmFpnView view = new frmFpnView(icd, scd, "VIRT1", "P14D"))
            {
                Assert.True(string.IsNullOrEmpty(view.ErrorMessage), view.ErrorMessage);
            }
        }

        [Fact]
        public void ExportKeepsTheModAndTheProjectKeepsItsReportControls()
        {
            // The virtual LN0 holds a Mod value that is not mapped, the virtual PTOC1 a report control block.
            string scd = Path.Combine(mFolder, "station.scd");
            string icd = Path.Combine(mFolder, "relay.icd");
            File.WriteAllText(scd, Scl(Ied("VIRT1", "VirtualRelay", "PROT", 1)
                .Replace(@"lnType=""LLN0_T"" />", @"lnType=""LLN0_T""><DOI name=""Mod""><DAI name=""stVal""><Val>1</Val></DAI></DOI></LN0>")
                .Replace(@"lnType=""PTOC_T"" prefix="""" />", @"lnType=""PTOC_T"" prefix=""""><ReportControl name=""rcb1"" rptID=""r1"" confRev=""1"" buffered=""false"" /></LN>")));
            File.WriteAllText(icd, Scl(Ied("TEMPLATE", "P14D", "System", 2).Replace(@"maxAttributes=""50"" />", @"maxAttributes=""50"" /><ConfReportControl max=""4"" />")));

            // Exports are checked against the schema beside the program, here the test's copy.
            string schema = Path.Combine(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas"), "scl.xsd");
            cFPNEngine engine = new cFPNEngine(icd, scd, schema);
            string error = string.Empty;
            Assert.True(engine.SetVirtIED("VIRT1", ref error), error);
            cFPNMapNode physical = null, virtualIed = null, output = null;
            engine.GetMapperData(ref physical, ref virtualIed, ref output, engine.GetPhysicalDeviceType());
            engine.MapNode(FindNode(virtualIed, ":PTOC:1/Op"), FindNode(physical, ":PTOC:1/Op"));

            string cid = Path.Combine(mFolder, "bay1.cid");
            engine.ExportToCID(cid, "1.0", new GooseConfig(), engine.GetPhysicalDeviceType());
            XNamespace ns = "http://www.iec.ch/61850/2003/SCL";
            Assert.Contains(XDocument.Load(cid).Descendants(ns + "LN0").Elements(ns + "DOI"), x => (string)x.Attribute("name") == "Mod");

            string project = Path.Combine(mFolder, "bay1.fpn");
            engine.SaveProject(project);
            cFPNEngine reopened = new cFPNEngine(project, schema);
            Assert.Equal(0u, reopened.CompatibilitySummary.NumberOfUnsupportedLnClasses);
            reopened.FillComareViewDetails();
            Assert.Contains(reopened.VirtualIedUnbufferedRcbs, x => x.Name == "rcb1");
        }

        [Fact]
        public void CompatibilitySummaryFailsWhenThePhysicalIedCannotBeRead()
        {
            // The physical PTOCs lack their lnType, so its LNs cannot be counted by type.
            string scd = Path.Combine(mFolder, "station.scd");
            string icd = Path.Combine(mFolder, "relay.icd");
            File.WriteAllText(scd, Scl(Ied("VIRT1", "VirtualRelay", "PROT", 1)));
            File.WriteAllText(icd, Scl(Ied("TEMPLATE", "P14D", "System", 2).Replace(@" lnType=""PTOC_T""", "")));

            string schema = Path.Combine(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas"), "scl.xsd");
            cFPNEngine engine = new cFPNEngine(icd, scd, schema);
            string error = string.Empty;
            Assert.True(engine.SetVirtIED("VIRT1", ref error), error);

            Assert.ThrowsAny<Exception>(() => engine.CompatibilitySummary);
        }

        [Fact]
        public void CompareViewFillsWithoutASummaryAskedFirst()
        {
            string scd = Path.Combine(mFolder, "station.scd");
            string icd = Path.Combine(mFolder, "relay.icd");
            File.WriteAllText(scd, Scl(Ied("VIRT1", "VirtualRelay", "PROT", 1)));
            File.WriteAllText(icd, Scl(Ied("TEMPLATE", "P14D", "System", 2)));

            string schema = Path.Combine(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas"), "scl.xsd");
            cFPNEngine engine = new cFPNEngine(icd, scd, schema);
            string error = string.Empty;
            Assert.True(engine.SetVirtIED("VIRT1", ref error), error);

            engine.FillComareViewDetails();
            Assert.Contains(engine.VirtualIedCompareNodes, x => x.Name == "PTOC");
        }

        [Fact]
        public void UnmappingADoiPutsBackTheVirtualDoiWithoutPrivatesAndKeepsTheVirtualFile()
        {
            // The virtual PTOC1's Op carries a Private of its own and one on its DAI.
            string scd = Path.Combine(mFolder, "station.scd");
            string icd = Path.Combine(mFolder, "relay.icd");
            File.WriteAllText(scd, Scl(Ied("VIRT1", "VirtualRelay", "PROT", 1).Replace(@"lnType=""PTOC_T"" prefix="""" />",
                @"lnType=""PTOC_T"" prefix=""""><DOI name=""Op""><Private type=""Note"">a</Private><DAI name=""general""><Private type=""Note"">b</Private></DAI></DOI></LN>")));
            File.WriteAllText(icd, Scl(Ied("TEMPLATE", "P14D", "System", 2)));

            string schema = Path.Combine(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas"), "scl.xsd");
            cFPNEngine engine = new cFPNEngine(icd, scd, schema);
            string error = string.Empty;
            Assert.True(engine.SetVirtIED("VIRT1", ref error), error);
            cFPNMapNode physical = null, virtualIed = null, output = null;
            engine.GetMapperData(ref physical, ref virtualIed, ref output, engine.GetPhysicalDeviceType());
            cFPNMapNode op = FindNode(virtualIed, ":PTOC:1/Op");
            engine.MapNode(op, FindNode(physical, ":PTOC:1/Op"));
            engine.UnMap(op.ElementPath, FPNNodeType.DOI);

            string project = Path.Combine(mFolder, "bay1.fpn");
            engine.SaveProject(project);
            string content = Path.Combine(mFolder, "content");
            new ICSharpCode.SharpZipLib.Zip.FastZip().ExtractZip(project, content, null);
            XNamespace ns = "http://www.iec.ch/61850/2003/SCL";
            XElement outOp = XDocument.Load(Path.Combine(content, "Output.xml")).Descendants(ns + "DOI").Single(x => (string)x.Attribute("name") == "Op");
            Assert.Empty(outOp.DescendantsAndSelf().Elements(ns + "Private"));
            XElement virtOp = XDocument.Load(Path.Combine(content, "station.scd")).Descendants(ns + "DOI").Single(x => (string)x.Attribute("name") == "Op");
            Assert.Equal(2, virtOp.Descendants(ns + "Private").Count());
        }

        [Fact]
        public void ChangeIedWorkerFailsWhenTheDeviceDescriptionCannotBeRead()
        {
            string scd = Path.Combine(mFolder, "station.scd");
            string icd = Path.Combine(mFolder, "relay.icd");
            File.WriteAllText(scd, Scl(Ied("VIRT1", "VirtualRelay", "PROT", 1)));
            File.WriteAllText(icd, "not a device description");

            string schemas = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas");
            using (FpnChangeIEDWorker worker = new FpnChangeIEDWorker(scd, "VIRT1", icd, null, schemas))
            {
                worker.RunWorkerAsync();
                Assert.True(System.Threading.SpinWait.SpinUntil(() => worker.IsCompleted, 60000));
                Assert.Equal(CommonsLib.BackgroundOperation.BackgroundOperationStatus.Error, worker.Status);
            }
        }

        private static cFPNMapNode FindNode(cFPNMapNode node, string pathEnd)
        {
            if (node.ElementPath != null && node.ElementPath.EndsWith(pathEnd))
                return node;
            return node.ChildNodes == null ? null : node.ChildNodes.Select(x => FindNode(x, pathEnd)).FirstOrDefault(x => x != null);
        }

        private static bool IsPtocOp(TreeNode node)
        {
            cFPNMapNode mapNode = (cFPNMapNode)node.Tag;
            return mapNode.NodeType == FPNNodeType.DO && mapNode.Name == "Op" && node.Parent != null && node.Parent.Text.Contains("PTOC1");
        }

        private static TreeNode Find(TreeNodeCollection nodes, Func<TreeNode, bool> match)
        {
            foreach (TreeNode node in nodes)
            {
                if (node.Tag is cFPNMapNode && match(node))
                    return node;
                TreeNode found = Find(node.Nodes, match);
                if (found != null)
                    return found;
            }
            return null;
        }
    }
}
