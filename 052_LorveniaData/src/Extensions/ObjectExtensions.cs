/*
 * Deep-copies a value through a Newtonsoft.Json round trip, so the copy keeps only the state the
 * serializer writes.
 */
using Newtonsoft.Json;

namespace Lorvenia.Data.Extensions
{
	public static class ObjectExtensions
	{
		public static T Clone<T>(this T that)
		{
			string jsonSettingModel = JsonConvert.SerializeObject(that);
			return JsonConvert.DeserializeObject<T>(jsonSettingModel);
		}
	}
}
