/*
 * Declares an empty public class with no fields or methods.
 */
namespace IEC103DotNetDriver.SR
{
    public class CDocument
    {
    }
}
