/*
 * A parameter with extra text fields whose display name prefers the description.
 */
namespace Lorvenia.Data.DeviceModels
{
	public class P5Parameter : GenericParameter
	{
		public string Range { get; set; }
		public string ValuePrev { get; set; }
		public string Length { get; set; }
		public string Desc { get; set; }

		/// <summary>
		/// Whitespace-only Desc counts as empty, so Name is shown instead.
		/// </summary>
		public override string DisplayName => string.IsNullOrWhiteSpace(Desc) ? Name : Desc;
	}
}
