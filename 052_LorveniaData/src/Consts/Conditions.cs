/*
 * Holds the lowercase key text "condition" as a shared constant.
 */
namespace Lorvenia.Data.Consts
{
	public class Conditions
	{
		public const string ConditionKey = "condition";
	}
}
