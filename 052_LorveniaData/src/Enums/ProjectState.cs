/*
 * Project states, where Default is member zero and Busy and Ready follow.
 */
namespace Lorvenia.Data.Enums
{
	public enum ProjectState
	{
		Default,
		Busy,
		Ready
	}
}
