using System.CodeDom.Compiler;
using System.Xml.Serialization;

namespace Lorvenia.Data.Schemas.ConversionTemplates
{
	[System.SerializableAttribute()]
	[GeneratedCodeAttribute("xsd", "4.7.2558.0")]
	[XmlTypeAttribute(Namespace = "http://www.vendor.example/LORVENIA/SettingConverter/ConversionTemplate")]
	public enum conversionTypeEnum
	{
		strict,

		recommended,

		manual,

		unavailable,
	}

	[System.SerializableAttribute()]
	[GeneratedCodeAttribute("xsd", "4.7.2558.0")]
	[XmlTypeAttribute(Namespace = "http://www.vendor.example/LORVENIA/SettingConverter/ConversionTemplate")]
	public enum matrixConnectionTypeEnum
	{
		unknown,

		notConnected,

		connected,

		connectedAndLatched,
	}

	[System.SerializableAttribute()]
	[GeneratedCodeAttribute("xsd", "4.7.2558.0")]
	[XmlTypeAttribute(Namespace = "http://www.vendor.example/LORVENIA/SettingConverter/ConversionTemplate")]
	public enum ruleHitPolicyEnum
	{
		single,

		multi,
	}
}
