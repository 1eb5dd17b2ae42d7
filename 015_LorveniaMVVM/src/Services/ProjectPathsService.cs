/*
 * Converts the file paths held in a ProjectModel between absolute form and form relative to a
 * project file's folder. Both methods work on the object returned by _mapper.Map rather than
 * changing the model passed in. Each walks the model's paths through its integer indexer from 0 to
 * PropertiesPathsCount, and blank paths are left as they are in both directions.
 */
using System;
using System.IO;
using System.Linq;
using AutoMapper;
using Lorvenia.Data.Extensions;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Interface.Services;

namespace Lorvenia.MVVM.Services
{
    public class ProjectPathsService : IProjectPathsService
    {
        private readonly IMapper _mapper;
        public ProjectPathsService(IMapper mapper) { _mapper = mapper; }
        public ProjectModel ToRelativePaths(string relativeTo, ProjectModel model)
        {
            ProjectModel updatedModel = _mapper.Map<ProjectModel>(model);
            // The trailing backslash makes the folder the base for MakeRelativeUri. Without it,
            // the last folder name would be treated as a file and relative paths would be computed
            // from its parent.
            Uri mainPath = new Uri(Path.GetDirectoryName(relativeTo) + "\\");
            for (int i = 0; i < updatedModel.PropertiesPathsCount; i++)
            {
                string path = updatedModel[i];
                if (!string.IsNullOrWhiteSpace(path) && Path.IsPathRooted(path))
                {
                    // For relativeTo C:\Proj\p.x and path C:\Proj\in\my file.txt, the relative URI
                    // is in/my%20file.txt, which is unescaped to in/my file.txt with forward
                    // slashes. A path on another drive gives an absolute URI and is left
                    // unchanged.
                    Uri relativeUri = mainPath.MakeRelativeUri(new Uri(path, UriKind.Absolute));
                    if (!relativeUri.IsAbsoluteUri)
                    {
                        updatedModel[i] = Uri.UnescapeDataString(relativeUri.ToString());
                    }
                }
            }

            return updatedModel;
        }
        public ProjectModel ToAbsolutePaths(string relativeTo, ProjectModel model)
        {
            ProjectModel updatedModel = _mapper.Map<ProjectModel>(model);
            string mainPath = Path.GetDirectoryName(relativeTo) + "\\";
            for (int i = 0; i < updatedModel.PropertiesPathsCount; i++)
            {
                string path = updatedModel[i];
                // Non-rooted input is either a file URI string, which is turned back into a local
                // path, or a relative path, which is resolved against the project folder and given
                // backslashes.
                if (!string.IsNullOrWhiteSpace(path) && !Path.IsPathRooted(path))
                {
                    // A path on another drive may have been saved as an absolute file URI.
                    updatedModel[i] = Uri.TryCreate(path, UriKind.Absolute, out Uri fileUri) && fileUri.IsFile
                        ? fileUri.LocalPath
                        : new Uri(path, UriKind.Relative).ToAbsolute(mainPath).Replace('/', '\\');
                }
                else if (!string.IsNullOrWhiteSpace(path))
                {
                    // Backward compatibility here
                    if (path.Contains('/'.ToString()))
                    {
                        // Rooted paths are kept; only their forward slashes become backslashes.
                        updatedModel[i] = path.Replace('/', '\\');
                    }
                }
            }

            return updatedModel;
        }
    }
}
