/*
 * Declares two callback types: one with no arguments, and one reporting current progress against a
 * maximum.
 */
namespace Studio.Data.Facade.Workers
{
    public delegate void MarkAsNonModified();
    public delegate void SetProgress(int currentPercents, int maximumPercents);
}
