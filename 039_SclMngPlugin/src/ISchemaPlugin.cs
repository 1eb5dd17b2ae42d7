using System.Xml.Linq;

namespace SclMng.Plugin
{
    /// <summary>
    /// Schema plugin. Validates an SCL document against its schema.
    /// </summary>
    public interface ISchemaPlugin
    {
        /// <summary>
        /// Run pre-defined process to validate SCL.
        /// </summary>
        /// <param name="sclDoc">XDocument of the SCL to validate using XML Schema.</param>
        /// <returns>True if the SCL is valid </returns>
        bool Validate(XDocument sclDoc);

        /// <summary>
        /// Gets the plugin version.
        /// </summary>
        /// <value>
        /// A string describing the version of the plugin.
        /// </value>
        string Version { get; }
    }
}
