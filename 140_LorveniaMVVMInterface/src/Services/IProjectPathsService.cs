using Lorvenia.Data.Models;

namespace Lorvenia.MVVM.Interface.Services
{
    public interface IProjectPathsService
    {
        ProjectModel ToRelativePaths(string relativeTo, ProjectModel model);

        ProjectModel ToAbsolutePaths(string relativeTo, ProjectModel model);
    }
}
