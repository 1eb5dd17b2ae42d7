using System;
using System.Xml;
using System.Collections.Generic;

namespace DataModel.iec61850
{
	//
	// functions useful for subclasses
	//

	public abstract class SCLNode
	{
		/// <summary>
		/// Each node writes its own element and its children into the writer passed in, so the
		/// caller owns opening and closing the enclosing document.
		/// </summary>
		public abstract void WriteXML (XmlWriter writer, SCLSettings settings);
	}

	//
	// @class SCLSettings
	// Provides settings and information concerning the SCL
	// creation.
	//

	public class SCLSettings
	{
		/// <summary>
		/// If true then only export part which are compatible with the ICD file format
		/// </summary>
		public bool IsICD { get; set; }

		/// <summary>
		/// If true then information which is helpful to manage a connection to target
		/// is included, e.g. IED name, IEC 61850 addresses, access point names
		/// </summary>
		public bool IsConnected{ get; set; }

		/// <summary>
		/// If true then the indices of RCBs are included in the report name (ListIndexedRCBs=false)
		/// or included in a subscription list also included in the SCL file (ListIndexedRCBs=true)
		/// </summary>
		public bool ListIndexedRCBs{ get; set; }

		/// <summary>
		/// Edition of the SCL file format. Supported values:
		/// - 1: Edition 1
		/// - 2: Edition 2
		/// - 2 Amd.1: Edition 2 with Amendment 1
		/// </summary>
		public string Edition{ get; set; } = Edition1;

		/// <summary>
		/// Revision number of the SCL file. Default revision is 1.
		/// </summary>
		public int Revision { get; set; } = 1;

		/// <summary>
		/// If true then the ClientServices section is created in the SCL file.
		/// </summary>
		public bool ClientServices{ get; set; }

		/// <summary>
		/// Indicates that dynamic association should be possible. in order to support
		/// this option the number of logical IP addresses should be equal to the maximum
		/// number of clients + 1.
		/// </summary>
		public bool NroDynAssociation{ get; set; }

		/// <summary>
		/// True when the AppID value shall be adjusted according to the standard Reg10 range
		/// </summary>
		public bool StandardGSEControlAppId{ get; set; }

		/// <summary>
		/// Edition values are compared as strings; "2 Amd.1" is a distinct value, not a numeric
		/// edition.
		/// </summary>
		public static readonly string Edition1 = "1";
		public static readonly string Edition2 = "2";
		public static readonly string Edition2Amd1 = "2 Amd.1";
	}

	/// <summary>
	/// Reference to a sub-structure which belongs to a structured data object
	/// </summary>
	public class SDI : SCLNode
	{
		/// <summary>
		/// Parent object, another SDI instance or a LDevice
		/// </summary>
		public object Parent { get; set; }
		public DOType ParentTypeObj { get; set; }
		public string Name { get; set; }

		/// <summary>
		/// 1-dimensional index of DA or SDO in DO or SDO
		/// </summary>
		public int Index { get; set; } = -1;
		public string Desc { get; set; }
		public List<SCLNode> Children { get; set; } = new List<SCLNode>();
		public DOType TypeObj { get; set; }

		public override void WriteXML (XmlWriter writer, SCLSettings settings)
		{
			writer.WriteStartElement ("SDI");

			writer.WriteAttributeString ("name", Name);

			// Index defaults to -1, so the "ix" attribute is written only when an index has been
			// assigned (0 or greater).
			if (Index > -1)
				writer.WriteAttributeString ("ix", Index.ToString());

			// A null description omits the attribute entirely rather than writing an empty one.
			if (Desc != null)
				writer.WriteAttributeString ("desc", Desc);

			for (int i = 0, len = Children.Count; i < len; i++)
			{
			    var item = Children [i];
                // Null children are skipped, so the list may hold gaps without breaking the
                // output.
                item?.WriteXML (writer, settings);
			}

			writer.WriteEndElement ();
		}
	}

	public class TypeMember
	{
		public enum MemberType
		{
			NONE = -1,
			DO = 0,
			SDO = 1,
			DA = 2,
			BDA = 3
		}

		public enum BasicType
		{
			NONE = -1,
			BOOLEAN = 0,
			INT8 = 1,
			INT16 = 2,
			INT24 = 3,
			INT32 = 4,
			INT64 = 5,
			INT128 = 6,
			INT8U = 7,
			INT16U = 8,
			INT24U = 9,
			INT32U = 10,
			FLOAT32 = 11,
			FLOAT64 = 12,
			Enum = 13,
			Dbpos = 14,
			Tcmd = 15,
			Quality = 16,
			Timestamp = 17,
			VisString32 = 18,
			VisString64 = 19,
			VisString65 = 20,
			VisString129 = 21,
			VisString255 = 22,
			Octet64 = 23,
			Unicode255 = 24,
			Struct = 25,
			EntryTime = 26,
			Check = 27,
			ObjRef = 28,
			Currency = 29,
			PhyComAddr = 30,
			TrgOps = 31,
			OptFlds = 32,
			SvOptFlds = 33,
		}

		public enum ValueKind
		{
			NONE = -1,
			Spec = 0,
			Conf = 1,
			RO = 2,
			Set = 3
		}

		public string Name { get; set; }
		public string TypeStr { get; set; }

		// type of DOType member: DO, SDO, DA, BDA
		public MemberType Type { get; set;} = MemberType.NONE;

		public string Fc { get; set; }
		public string Desc { get; set; }

		public BasicType BType { get; set; } = BasicType.NONE;

		/// <summary>
		/// Counter for consistency check of at least one DA member must be included
		/// </summary>
		public int Count { get; set; } = -1;

		/// <summary>
		/// Value attribute within ExtRef which corresponds to one DO
		/// </summary>
		public ValueKind ValKind { get; set;} = ValueKind.NONE;
		public string SAddr { get; set; }

		/// <summary>
		/// Control information for a data change
		/// </summary>
		public bool? DataChange { get; set; }
		/// <summary>
		/// Control information for a quality change
		/// </summary>
		public bool? QualityChange { get; set; }
		/// <summary>
		/// Indicates whether a data value can be read by a client application after a change
		/// </summary>
		public bool? DataUpdate { get; set; }
		public string Value { get; set; }
		public DataTypeNode TypeObj { get; set;}
		public List<ProtNS> ProntNs { get; set; }

		/// <summary>
		/// Parsing is case-sensitive and must match an enum member name, e.g. "INT32U"; on failure
		/// the error is logged, false is returned and BType keeps its previous value.
		/// </summary>
		public bool ParseBasicType(string type){
			try {
				// Enum.Parse also accepts numeric strings, so "4" yields INT32 and an out-of-range
				// number like "99" succeeds with an undefined value.
				BType = (TypeMember.BasicType)Enum.Parse (typeof(TypeMember.BasicType), type);
			} catch(ArgumentException e) {
			    VelraBex.Common.EPLogger.Current.Error (VelraBex.Infrastructure.Enums.LogPrefix.LOCAL, "TypeMember.ParseBasicType", e, type);
				return false;
			}
			return true;
		}

		/// <summary>
		/// Same rules as ParseBasicType: an unknown name logs, returns false and leaves ValKind
		/// unchanged.
		/// </summary>
		public bool ParseValueKind(string type){
			try { 
				ValKind = (TypeMember.ValueKind)Enum.Parse (typeof(TypeMember.ValueKind), type);
			} catch(ArgumentException e) {
			    VelraBex.Common.EPLogger.Current.Error (VelraBex.Infrastructure.Enums.LogPrefix.LOCAL, "TypeMember.ParseValueKind", e, type);
				return false;
			}
			return true;
		}
	}

	public class SubNetwork : SCLNode
	{
		/// <summary>
		/// Without an assigned name the subnetwork is written as "NONE".
		/// </summary>
		public string Name { get; set; } = "NONE";
		public List<AccessPoint> APs { get; set; } = new List<AccessPoint>();

		public override void WriteXML (XmlWriter writer, SCLSettings settings)
		{
			writer.WriteStartElement ("SubNetwork");

			writer.WriteAttributeString ("name", Name);

			string bytestr = null;

			for (int i = 0, len = APs.Count; i < len; i++)
			{
				var item = APs [i];
				// Null access points are skipped; for the rest, IED, AP_ID, IP, Netmask and
				// Gateway must be set, or the write throws.
				if (item != null) {
					writer.WriteStartElement ("ConnectedAP");

					writer.WriteAttributeString ("iedName", item.IED.Name);
					writer.WriteAttributeString ("apName", item.Name);

					writer.WriteStartElement ("Address");

					writer.WriteStartElement ("P");
					writer.WriteAttributeString ("type", "OSI-AP-Title");
					bytestr = item.AP_ID;
					// Dots in the AP title are written as commas, e.g. "1.3.9999.33" becomes
					// "1,3,9999,33".
					bytestr = bytestr.Replace (".", ",");
					writer.WriteString (bytestr);
					writer.WriteEndElement ();

					writer.WriteStartElement ("P");
					writer.WriteAttributeString ("type", "OSI-AE-Qualifier");
					writer.WriteString (item.AE_Qualifier);
					writer.WriteEndElement ();

					writer.WriteStartElement ("P");
					writer.WriteAttributeString ("type", "OSI-PSEL");
					// Selectors are written as fixed-width uppercase hex: PSEL with 8 digits, SSEL
					// and TSEL with 4, e.g. TSelector 1 becomes "0001".
					bytestr = $"{item.PSelector:X8}";
					writer.WriteString (bytestr);
					writer.WriteEndElement ();

					writer.WriteStartElement ("P");
					writer.WriteAttributeString ("type", "OSI-SSEL");
					bytestr = $"{item.SSelector:X4}";
					writer.WriteString (bytestr);
					writer.WriteEndElement ();

					writer.WriteStartElement ("P");
					writer.WriteAttributeString ("type", "OSI-TSEL");
					bytestr = $"{item.TSelector:X4}";
					writer.WriteString (bytestr);
					writer.WriteEndElement ();

					writer.WriteStartElement ("P");
					writer.WriteAttributeString ("type", "IP");
					writer.WriteString (item.IP.ToString ());
					writer.WriteEndElement ();

					writer.WriteStartElement ("P");
					writer.WriteAttributeString ("type", "IP-SUBNET");
					writer.WriteString (item.Netmask.ToString ());
					writer.WriteEndElement ();

					writer.WriteStartElement ("P");
					writer.WriteAttributeString ("type", "IP-GATEWAY");
					writer.WriteString (item.Gateway.ToString ());
					writer.WriteEndElement ();

					// This closes the Address element; the GSE entries must follow it inside
					// ConnectedAP.
					writer.WriteEndElement ();

					// GOOSE mapping comes next
					for(int g = 0; g < item.IED.GoCBs.Count; g++)
					{
						// The cast yields null for entries that are not GoCB, and the next lines
						// would then throw.
						var gse = item.IED.GoCBs [g] as G5.iec61850.GoCB;

						writer.WriteStartElement ("GSE");
						writer.WriteAttributeString ("ldInst", gse.LdInst);
						writer.WriteAttributeString ("cbName", gse.Name);

						writer.WriteStartElement ("Address");

						writer.WriteStartElement ("P");
						writer.WriteAttributeString ("type", "VLAN-ID");
						// VLAN-ID is 3-digit hex, e.g. 5 becomes "005"; APPID is 4-digit hex, e.g.
						// 0x3001 stays "3001".
						writer.WriteString (gse.VlanID.ToString ("X3"));
						writer.WriteEndElement ();

						writer.WriteStartElement ("P");
						writer.WriteAttributeString ("type", "VLAN-PRIORITY");
						writer.WriteString (gse.VlanPriority.ToString ());
						writer.WriteEndElement ();

						writer.WriteStartElement ("P");
						writer.WriteAttributeString ("type", "MAC-Address");
						writer.WriteString (gse.DestMAC);
						writer.WriteEndElement ();

						writer.WriteStartElement ("P");
						writer.WriteAttributeString ("type", "APPID");
						writer.WriteString (gse.AppID.ToString ("X4"));
						writer.WriteEndElement ();

						writer.WriteEndElement ();

						// MinTime and MaxTime carry multiplier "m", so the values are in
						// milliseconds.
						writer.WriteStartElement ("MinTime");
						writer.WriteAttributeString ("unit", "s");
						writer.WriteAttributeString ("multiplier", "m");
						writer.WriteString (gse.MinTime.ToString ());
						writer.WriteEndElement ();

						writer.WriteStartElement ("MaxTime");
						writer.WriteAttributeString ("unit", "s");
						writer.WriteAttributeString ("multiplier", "m");
						writer.WriteString (gse.MaxTime.ToString ());
						writer.WriteEndElement ();

						writer.WriteEndElement ();
					}
					// This closes ConnectedAP, after its Address and all GSE entries.
					writer.WriteEndElement ();
				}
			}

			writer.WriteEndElement ();
		}
	}

	public class URCB : RCB
	{
	}
}
