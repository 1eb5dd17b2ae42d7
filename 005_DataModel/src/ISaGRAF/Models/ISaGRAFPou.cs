/*
 * Holds the paths of one POU: its .xtc file, fixed at creation, and the .isaxml and annex paths,
 * which can be filled in later.
 */
namespace DataModel.ISaGRAF.Models
{
  public class ISaGRAFPou
  {
    public string XtcFile { get; }
    public string IsaxmlFile { get; set; }
    public string AnnexFile { get; set; }
    public string Name { get; }

    public ISaGRAFPou(string xtcFile, string isaxaml, string name)
    {
      XtcFile = xtcFile;
      IsaxmlFile = isaxaml;
      Name = name;
    }
  }
}
