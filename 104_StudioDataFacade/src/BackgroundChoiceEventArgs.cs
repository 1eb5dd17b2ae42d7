/*
 * Carries the choice buttons announced by a background operation's WaitingForUserChoice event.
 */
using Melrovex.Common;

namespace Studio.Data.Facade
{
	public class BackgroundChoiceEventArgs : EventArgs<BackgroundChoiceButtons>
	{
		public BackgroundChoiceEventArgs(BackgroundChoiceButtons options)
			: base (options)
		{
		}
	}
}
