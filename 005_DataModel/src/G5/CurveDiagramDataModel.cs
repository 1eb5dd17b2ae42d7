/*
 * Plain holder for one curve diagram's title, samples, sample count, resolution and labels.
 */
namespace DataModel.G5
{
	public class CurveDiagramDataModel
	{
		public string Title { get; set; }
		public int SampleCount { get; set; }
		public int Resolution { get; set; }
		public string ResolutionLabel { get; set; }
		public int[] Samples { get; set; }
		public string SamplesLabel { get; set; }
	}
}
