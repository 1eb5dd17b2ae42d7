/*
 * Folder level of the comparison tree, holding its groups, a visibility flag and the folder's
 * comparison status.
 */
using System.Collections.Generic;
using VelraBex.Infrastructure.Enums.Comparison;

namespace VelraBex.Services.Domain.Comparison
{
    public class FolderModel
    {
        public FolderModel()
        {
            this.Groups = new List<GroupModel>();
            // Folders start visible with an empty group list, and ComparisonStatus keeps its
            // default until set.
            IsVisibile = true;
        }
      
        public string DisplayName { get; set; }
        public string Name { get; set; }
        public bool IsVisibile { get; set; }
        public ComparisonStatus ComparisonStatus { get; set; }
        public IList<GroupModel> Groups { get; set; }
    }
}
