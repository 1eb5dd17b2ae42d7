
/*
 * Declares a contract that exposes a settable disturbance format mode, an array of supported
 * format strings and a default format index.
 */
namespace Studio.View.Module.Document.Disturbances
{
    public interface IDisturbanceFormatProvider
    {
        DisturbanceFormatProviderModeEnum Mode { get; set; }

        string[] SupportedFormats { get; }

        int DefaultFormatIndex { get; }
    }
}
