/*
 * One-string message callback, passed to ISettingsTemplateMerger.SetMessageDelegate.
 */
namespace Studio.Data.Facade.TemplatePropagatation
{
    public delegate void ChangeMessageDelegate(string msg);
}
