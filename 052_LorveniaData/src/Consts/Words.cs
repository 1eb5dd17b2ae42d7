/*
 * Shared word constants, each spelled exactly like its field name, so the text can serve as a key
 * or label.
 */
namespace Lorvenia.Data.Consts
{
	public static class Words
	{
		public const string LorveniaP3 = "LorveniaP3";
		public const string LorveniaP5 = "LorveniaP5";
		public const string ConditionIndex = "ConditionIndex";
		public const string Id = "Id";
		public const string Fullname = "Fullname";
		public const string Property = "Property";
	}
}
