/*
 * Declares an observer contract for validating an XML file against a schema kind and for being
 * notified.
 */
namespace Studio.Tools.CCT.Data.Interface
{
    public interface IFormulaValidatorObserver
    {
        void ValidateXml(string xmlFile, XMLSchemaType eSchema);
        void Notify();
    }
}
