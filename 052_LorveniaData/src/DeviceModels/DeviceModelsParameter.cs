/*
 * Groups four device sequences, an input list and a P5 list from a file and from a conversion
 * template. Each starts as an empty list, so it can be enumerated without a null check unless a
 * caller assigns null.
 */
using System.Collections.Generic;
using Lorvenia.SettingConverter.Interface;

namespace Lorvenia.Data.DeviceModels
{
	public class DeviceModelsParameter
	{
		public IEnumerable<IDevice> FileInputDevices { get; set; } = new List<IDevice>();
		public IEnumerable<IDevice> FileP5Devices { get; set; } = new List<IDevice>();
		public IEnumerable<IDevice> ConversionTemplateInputDevices { get; set; } = new List<IDevice>();
		public IEnumerable<IDevice> ConversionTemplateP5Devices { get; set; } = new List<IDevice>();
	}
}
