/*
 * Holds an arrow separator, with one space on each side, as a shared string constant.
 */
namespace Lorvenia.Data.Consts
{
	public static class Separator
	{
		public const string PathArrowSeparator = " -> ";
	}
}
