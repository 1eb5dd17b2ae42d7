/*
 * Named folder with a description, plus a rule that hides folders described as SYSMODE unless
 * system mode is on.
 */
namespace VelraBex.Services.Domain.Comparison
{
    public class DescriptedFolder
    {
        public DescriptedFolder(string name, string description)
        {
            Name = name;
            Description = description;
        }

        public string Name { get; }

        public string Description { get; }

        public static bool IsVisible(string folderDescription, bool sysMode)
        {
            string reservedFolderDescription = "SYSMODE";
            // The string comparison is exact, and a null description stays visible.
            return (folderDescription != reservedFolderDescription || sysMode);
        }
    }
}
