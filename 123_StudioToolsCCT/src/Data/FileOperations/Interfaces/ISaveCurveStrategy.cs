/*
 * Declares one curve-saving operation that takes a Curve and returns an int.
 */
namespace Studio.Tools.CCT.Data.FileOperations.Interfaces
{
    public interface ISaveCurveStrategy
    {
        int SaveCurve(Curve cv);
    }
}
