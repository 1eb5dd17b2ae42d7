/*
 * Kinds of configuration an update carries; Unknown is 0 and therefore the default.
 */
namespace DataModel.G5.UpdateLanguage
{
    public enum ConfigurationType
    {
        Unknown,
        Firmware,
        Language
    }
}
