/*
 * Lists three XML schema kinds numbered implicitly from zero: eDTD, eXDR, eSchema.
 */
namespace Studio.Tools.CCT.Data.Interface
{
    public enum XMLSchemaType
    {
        eDTD,
        eXDR,
        eSchema
    };
}
