/*
 * Reads the name and comment of a PXF project and of its first configuration into a small
 * immutable object. Unless isExtracted is set, the file is unpacked through GetPxfFileStructure
 * and DeletePxfDirectory is called before the values are taken from the loaded structure.
 */
using System.Linq;

namespace DataModel.ISaGRAF.Models
{
  public class IsagrafProjectInfo
  {
    public string ProjectName { get; private set; }
    public string ProjectComment { get; private set; }

    public string ConfigName { get; private set; }
    public string ConfigComment { get; private set; }

    private IsagrafProjectInfo() { }

    public static IsagrafProjectInfo GetIsagrafProjectInfo(string path, bool isExtracted = false)
    {
      var file = isExtracted ? new PxfFileStructure(path) : PxfFileStructure.GetPxfFileStructure(path);

      if (!isExtracted)
      {
        file.DeletePxfDirectory();
      }

      // With no configurations, ConfigName and ConfigComment stay null.
      IsaGrafConfigurationFileStructure configuration = file.Configurations.FirstOrDefault()?.ConfigurationFileStructure;

      return new IsagrafProjectInfo
      {
        ProjectName = file.ProjectFile.Name,
        ProjectComment = file.ProjectFile.SingleTextLine,
        ConfigName = configuration?.Name,
        ConfigComment = configuration?.SingleTextLine
      };
    }
  }
}
