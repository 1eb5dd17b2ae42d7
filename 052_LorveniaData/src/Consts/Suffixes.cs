/*
 * Holds the report suffix, leading dot included, as a shared constant.
 */
namespace Lorvenia.Data.Consts
{
	public class Suffixes
	{
		public const string DotReport = ".report";
	}
}
