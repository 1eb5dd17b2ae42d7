/*
 * Holds a settable Channel array, null until assigned.
 */
namespace DataModel.G5
{
	public class ChannelList
	{
		public Channel[] Channels { get; set; }
	}
}
