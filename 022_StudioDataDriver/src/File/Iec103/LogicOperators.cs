/*
 * Six operator choices, numbered in declaration order from None 0 to AND_NOT 5.
 */
namespace Studio.Data.Driver.File.Iec103
{
	public enum LogicOperators
	{
		None,
		NOT,
		OR,
		AND,
		OR_NOT,
		AND_NOT
	}
}
