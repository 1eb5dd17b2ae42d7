using System.IO;
using Xunit;
namespace Configurator.Tests {
public class Dbg {
  [Fact] public void D() {
    var f = Path.Combine(Path.GetTempPath(), "fpndbg"); Directory.CreateDirectory(f);
    var t = new FpnEditorTests();
    var scd = Path.Combine(f,"s.scd"); var icd = Path.Combine(f,"r.icd");
    File.WriteAllText(scd, FpnEditorTests.Scl(FpnEditorTests.Ied("VIRT1", "VirtualRelay", "PROT", 1)));
    File.WriteAllText(icd, FpnEditorTests.Scl(FpnEditorTests.Ied("TEMPLATE", "P14D", "System", 2)));
    var e = new FPNLib.cFPNEngine(icd, scd, "x.xsd");
    string err = ""; string st = null; System.AppDomain.CurrentDomain.FirstChanceException += (s, a) => { if (st == null && a.Exception.Message.Contains("other")) st = a.Exception.GetType() + System.Environment.StackTrace; };
    try { e.SetVirtIED("VIRT1", ref err); } catch (System.Exception ex) { throw new System.Exception("SV " + ex); }
    Assert.True(err == "", err.Replace("\n"," | "));
  }
}}
