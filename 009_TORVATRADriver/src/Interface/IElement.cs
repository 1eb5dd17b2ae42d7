/*
 * Base of listed items, namely types, languages and model files, which carry only a selection
 * flag.
 */
namespace TORVATRA.Driver.Interface
{
    public interface IElement
    {
        bool Selected { get; set; }
    }
}
