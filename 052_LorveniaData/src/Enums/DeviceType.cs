/*
 * Tells input devices from P5 devices. Input is member zero, so it is the default.
 */
namespace Lorvenia.Data.Enums
{
	public enum DeviceType
	{
		Input,
		P5
	}
}
