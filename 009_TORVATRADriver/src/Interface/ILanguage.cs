/*
 * One language of a type: its read-only name, its model files as an editable list and as a
 * read-only view, a loaded flag, and a size that callers may set.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace TORVATRA.Driver.Interface
{
    public interface ILanguage : IElement
    {
        string Name 
        { 
            get;
        }

        List<IModelFile> ModelFiles
        {
            get;
            set;
        }

        ReadOnlyCollection<IModelFile> ModelFilesAsReadOnly
        {
            get;
        }

        bool IsLoaded
        {
            get;
        }

        long Size 
        { 
            get; 
            set; 
        }
    }
}
