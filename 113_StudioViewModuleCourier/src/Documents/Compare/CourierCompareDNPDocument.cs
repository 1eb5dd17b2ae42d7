using Studio.View.Module.Document;

namespace Studio.View.Module.Courier.Documents.Compare
{
    /// <summary>
    /// Side-by-side comparison of two Courier DNP3 files, opened by the file comparator through
    /// IFileComparatorDocument. Addresses show as in the DNP3 editor.
    /// </summary>
    public class CourierCompareDNPDocument : CourierCompareDocument
    {
        protected override string FormatAddress(CompareInfo info)
        {
            // Same form as the DNP3 editor: column 10, row 3 gives "C:0A R:03".
            return string.Format("C:{0:X2} R:{1:X2}", info.Column, info.Row);
        }
    }
}
