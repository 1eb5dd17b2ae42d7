/*
 * Root of a comparison result, holding the folders to show, the names, display names and metadata
 * of each side, and the device family.
 */
using System.Collections.Generic;
using VelraBex.Infrastructure.Enums;

namespace VelraBex.Services.Domain.Comparison
{
    public class ComparisonModel
    {
        public ComparisonModel()
        {
            // Folders starts as an empty list, while both metadata dictionaries stay null until
            // assigned.
            Folders = new List<FolderModel>();
        }
      
        public IList<FolderModel> Folders { get; set; }

        public string LeftName { get; set; }
        public string LeftDisplayName { get; set; }
        public string RightName { get; set; }

        public string RightDisplayName { get; set; }
        public Dictionary<string, string> LeftMetaInfo { get; set; }
        
        public Dictionary<string, string> RightMetaInfo { get; set; }
        
        public DeviceFamilyType DeviceFamilyType { get; set; }
    }
}
