/*
 * Holds one instance-level data attribute and writes it as a DAI element. The element carries
 * optional sAddr, ix and desc attributes and, when a value is set, a value element.
 */
using System.Xml;

namespace DataModel.iec61850
{
	#region Nested type: DAI
	public class DAI : SCLNode
	{
		#region Fields
		#endregion

		#region Constructors
		public DAI() { }
		#endregion

		#region Properties
		public object Parent { get; set; }
		public DOType ParentTypeObj { get; set; }
		public string Name { get; set; }
		public string Desc { get; set; }
		public string sAddr { get; set; }
		public TypeMember.ValueKind ValKind { get; set; } = TypeMember.ValueKind.NONE;
		public int Index { get; set; } = -1;
		public object TypeObj { get; set; }
		public string Value { get; set; }
		public string ConvertedValue { get; set; }
		#endregion

		#region Methods
		/// <summary>
		/// Method to write XML data
		/// </summary>
		/// <param name="writer">XmlWriter object</param>
		/// <param name="settings">Export configuration</param>
		public override void WriteXML(XmlWriter writer, SCLSettings settings)
		{
			writer.WriteStartElement("DAI");
			writer.WriteAttributeString("name", Name);
			if (sAddr != null)
			{
				writer.WriteAttributeString("sAddr", sAddr);
			}
			// Index defaults to -1, so ix is written only once a zero or positive index is
			// assigned.
			if (Index > -1)
			{
				writer.WriteAttributeString("ix", Index.ToString());
			}
			if (Desc != null)
			{
				writer.WriteAttributeString("desc", Desc);
			}

			if (Value != null)
			{
				// A value prefixed "dbItem_" has the text after those seven characters written
				// into a Private element, and the separate ConvertedValue written into Val. For
				// example, "dbItem_42" writes "42" as the Private text.
				if (Value.StartsWith("dbItem_"))
				{
					writer.WriteStartElement("Private");
					writer.WriteAttributeString("type", "JaldeMex-IEDPxx-dbItem");
					writer.WriteValue(Value.Substring(7));
					writer.WriteEndElement();
					writer.WriteStartElement("Val");
					writer.WriteValue(ConvertedValue);
				}
				else
				{
					writer.WriteStartElement("Val");
					writer.WriteValue(Value);
				}

				// Closes the Val element opened in either branch.
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
		}
		#endregion
	}
	#endregion
}
