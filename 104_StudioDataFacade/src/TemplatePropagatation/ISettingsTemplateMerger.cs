/*
 * Contract for merging settings between DataFile objects: callers supply message and user-choice
 * delegates, open and close files, count template-tagged settings, and merge with optional saving.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.TemplatePropagatation
{
    public interface ISettingsTemplateMerger
    {
        void SetMessageDelegate(ChangeMessageDelegate del);
        void SetUserChoiceDeleage(WaitForUserChoiceDelegate del);

        int GetSettingsTaggedAsTempalteCount(DataFile file);
        bool OpenFile(DataFile file);
        void CloseFile(DataFile file);
        bool Merge(DataFile srcFile, DataFile dstFile, bool saveAfterMerge);
        bool EnsureIsFileSaved(DataFile file, string message);
    }
}
