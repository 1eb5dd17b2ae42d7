/*
 * Exposes one DNP item of a Courier settings file as an editable setting through the native DNP
 * bridge. Type, unit, limits and enumerated texts are read from the item's descriptor on every
 * access, and the value is read and written as text. The children of the item are configured
 * points, addressed by a configured index (Cpi) and linked to a master index (Mpi) in the data
 * model. The point methods insert, reorder, remove and read them. ReadPoint picks the point class
 * from this item's Type, then GetPoint loads class, deadband, display and frozen fields that
 * SetPoint writes back. Every bridge call passes the file id.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.File;
using System.Diagnostics;
using System.Collections.ObjectModel;
using Melrovex.Globalization;

namespace Studio.Data.Driver.Courier
{
	public class ACourierDNPSetting : ASettingElement, ISetting
	{   
		/// <summary>
		/// File id passed to every bridge call; -1 when the parameterless constructor is used.
		/// </summary>
		int mlFileId;
		/// <summary>
		/// Id of this item; the descriptor, the value and the child points are all read through it.
		/// </summary>
		int mlItemId;
		/// <summary>
		/// Selects which prompt types Visible hides.
		/// </summary>
		Dnp3Version mFileVersion;
		/// <summary>
		/// Snapshot of Value taken by ResetInitialValue; null until that is first called.
		/// </summary>
		string m_InitialValue;

		#region public implementation

		/// <summary>
		/// Both ids are stored before Name is set; if setting Name throws, the base is disposed
		/// before the exception leaves the constructor. The Name setter of this class ignores its
		/// value.
		/// </summary>
		public ACourierDNPSetting(String sName, int lFileId, int lItemId, Dnp3Version fileVersion)
		{
			mlFileId = lFileId;
			mlItemId = lItemId;
			mFileVersion = fileVersion;
			bool InitSucceeded = false;
			try {
				Name = sName;
				InitSucceeded = true;
			} finally {
				if(!InitSucceeded) base.Dispose(true);
			}
		}

		public ACourierDNPSetting()
		{
			mlFileId = -1;
			mlItemId = -1;
			mFileVersion = Dnp3Version.Dnp3Unknown;
		}

		/// <summary>
		/// The setter drops the value; the name is only read, through the base getter.
		/// </summary>
		public override string Name
		{
			set { /* no implementation */ }
		}

		public virtual unsafe string Value
		{
			get { return this.GetValueString(false); }		
			set
			{
				// Reading the current value first keeps every other field of the struct as the
				// bridge holds it; only the text pointer is then replaced.
				CourierDnpItemValue itemValue = new CourierDnpItemValue();
				GetItemValue(mlItemId, ref itemValue);
				// The ANSI copy is unmanaged memory owned by this setter and freed once the bridge
				// call returns.
				itemValue.text = (sbyte*)Marshal.StringToHGlobalAnsi(value);
				ACourierDNPDll.CourierDnpSetItemValueStr(mlItemId, mlFileId, &itemValue);
				Marshal.FreeHGlobal((IntPtr)itemValue.text);
			}
		}

		public virtual string InitialValue
		{
			get { return m_InitialValue; }		
		}

		/// <summary>
		/// Later comparisons against InitialValue use the text Value returns at this moment.
		/// </summary>
		public virtual void ResetInitialValue()
		{
			m_InitialValue = this.Value;
		}

		public virtual string ValuePresentation
		{
			get { return this.GetValueString(true); }		
		}

		/// <summary>
		/// Limit and step texts come from this item's descriptor on each read; a failed descriptor
		/// read gives an empty string, and the setter ignores its value.
		/// </summary>
		public virtual unsafe string MaxValue
		{
			get
			{
				CourierDnpItemDesc desc = new CourierDnpItemDesc();
				return GetItemDesc(ref desc) ? ToString(desc.maxValue) : string.Empty;
			}
			set { /* no implementation */ }
		}

		public virtual unsafe string MinValue
		{
			get
			{
				CourierDnpItemDesc desc = new CourierDnpItemDesc();
				return GetItemDesc(ref desc) ? ToString(desc.minValue) : string.Empty;
			}
			set { /* no implementation */ }
		}

		public virtual unsafe string StepSize
		{
			get
			{
				CourierDnpItemDesc desc = new CourierDnpItemDesc();
				return GetItemDesc(ref desc) ? ToString(desc.step) : string.Empty;
			}
			set { /* no implementation */ }
		}

        /// <summary>
        /// V1 hides six prompt types and V3 hides three; every other version, and every type not
        /// listed, is visible. Type queries the bridge, so an unreadable descriptor yields
        /// INVALID_TYPE and the item stays visible.
        /// </summary>
        public override bool Visible
        {
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				switch(mFileVersion) 
				{   
					case Dnp3Version.Dnp3V1:
						switch(Type)
						{	
							case ISetting.tagDataType.PROMPT_IEC870TIME:
							case ISetting.tagDataType.PROMPT_ENUMERATED:
							case ISetting.tagDataType.PROMPT_BINARYFLAGS:
							case ISetting.tagDataType.PROMPT_IEC870CLASS:
							case ISetting.tagDataType.PROMPT_DNPXFORM:
							case ISetting.tagDataType.PROMPT_DNPFROZENTYPE:
								return false;

							default:
								return true;
						}
					case Dnp3Version.Dnp3V3:
						switch(Type)
						{	
							case ISetting.tagDataType.PROMPT_DNPSLAVEADDR:
							case ISetting.tagDataType.PROMPT_DNPSTACKID:
							case ISetting.tagDataType.PROMPT_DNPLASTRBELEVEL: 
								return false;

							default:
								return true;
						}    
					case Dnp3Version.Dnp3SubstationTime:
					case Dnp3Version.Dnp3Version31x :
						{
							return true;
						}

					case Dnp3Version.Dnp3IEC104:
						{
							return true;
						}

					default: return true;
				}
			}
        }

        /// <summary>
        /// Enabled, EnabledFPC and Modified report true whatever the item holds.
        /// </summary>
        public override bool Enabled
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return true;
            }
        }

        public virtual bool EnabledFPC //ISetting Members
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return true;
            }
        }

        public virtual bool Modified//ISetting members
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return true;
            }
        }

        public override bool IsGroup//ISetting members
        {
			[return: MarshalAs(UnmanagedType.U1)]
			get { return false; }
        }

        /// <summary>
        /// Row and Column are -1 because the item has no grid position.
        /// </summary>
        public virtual int Row //ISetting members
        {
            get { return -1; }
        }

        public virtual int Column //ISetting members
        {
            get { return -1; }
        }

        public virtual bool CapeExportable//ISetting Members
        {
			[return: MarshalAs(UnmanagedType.U1)]
            get {  return false; }
        }

        public virtual string CapeType//ISetting Members
        {
            get { return String.Empty; }
        }

		/// <summary>
		/// Built from GenericId of the base on each read.
		/// </summary>
		public virtual string GUID
		{
			get { return GenericId.ToString(); }
		}

		/// <summary>
		/// The prompt type of the item, as the DNP bridge describes it.
		/// </summary>
		public virtual ISetting.tagDataType Type
		{
			// The raw descriptor type is cast to the enum as it is; when the bridge fails,
			// INVALID_TYPE is returned.
			get
			{
				CourierDnpItemDesc desc = new CourierDnpItemDesc();
				return GetItemDesc(ref desc) ? (ISetting.tagDataType)desc.type : ISetting.tagDataType.INVALID_TYPE;
			}
		}

		public virtual unsafe string Unit
		{
			get
			{
				CourierDnpItemDesc desc = new CourierDnpItemDesc();
				return GetItemDesc(ref desc) ? ToString(desc.unit) : string.Empty;
			}
		}

		/// <summary>
		/// Texts of an enumerated value, or null when the value is not enumerated.
		/// </summary>
		public virtual unsafe ReadOnlyCollection<string> IndexStrings
		{
			get
			{
				CourierDnpItemDesc desc = new CourierDnpItemDesc();
				// Null covers three cases: a failed descriptor read, a count of zero or less, or a
				// null array. A null entry inside the array becomes an empty string.
				if (!GetItemDesc(ref desc) || desc.indexStringsCount <= 0 || desc.indexStrings == null)
					return null;
				List<string> result = new List<string>();
				for (int i = 0; i < desc.indexStringsCount; i++)
					result.Add(ToString(desc.indexStrings[i]));
				return result.AsReadOnly();
			}
		}

		public Dnp3Version Version
		{
			get { return mFileVersion; }
		}

		#endregion

		#region public point interface

		/// <summary>
		/// Each Restore method removes all children of the item and then appends the list's points
		/// one by one at the end, so the bridge ends up with the list's order.
		/// </summary>
		public void RestoreBinaryInputPointsList( List<Dnp3PointBinaryInput> list )
		{   
			RemoveAllPoints();

			int count = list.Count;
			for(int i = 0; i < count; i++)
			{
				Dnp3PointConfigured p = (Dnp3PointConfigured)list[i];
				this.InsertPoint( p, -1 );
			}
		}

		public void RestoreBinaryOutputPointsList( List<Dnp3PointBinaryOutput> list )
		{   
			RemoveAllPoints();

			int count = list.Count;
			for(int i = 0; i < count; i++)
			{
				Dnp3PointConfigured p = (Dnp3PointConfigured)list[i];
				this.InsertPoint( p, -1 );
			}
		}

		public void RestoreCounterPointsList( List<Dnp3PointCounter> list )
		{   
			RemoveAllPoints();

			int count = list.Count;
			for(int i = 0; i < count; i++)
			{
				Dnp3PointConfigured p = (Dnp3PointConfigured)list[i];
				this.InsertPoint( p, -1 );
			}
		}

		public void RestoreAnalogInputPointsList( List<Dnp3PointAnalogInput> list )
		{   
			RemoveAllPoints();

			int count = list.Count;
			for(int i = 0; i < count; i++)
			{
				Dnp3PointConfigured p = (Dnp3PointConfigured)list[i];
				this.InsertPoint( p, -1 );
			}
		}

		/// <summary>
		/// The write is followed by a read so the object holds what the bridge stored rather than
		/// what was asked for.
		/// </summary>
		public void UpdatePoint( Dnp3PointConfigured point )
		{   
			SetPoint(point);
			GetPoint(point);
		}

		public void MovePointUp( Dnp3PointConfigured point )
		{   
			// The result is checked only by a debug assertion; in a release build the call's
			// outcome is not reported.
			Boolean result = ACourierDNPDll.CourierDnpMoveItemUp(point.Cpi, mlFileId) != 0;
			Debug.Assert(result);
		}

		public void MovePointDown( Dnp3PointConfigured point )
		{   
			Boolean result = ACourierDNPDll.CourierDnpMoveItemDown(point.Cpi, mlFileId) != 0;
			Debug.Assert(result);
		}

		public void RemovePoint( Dnp3PointConfigured point )
		{   
			Boolean result = ACourierDNPDll.CourierDnpRemoveItem(point.Cpi, mlFileId) != 0;
			Debug.Assert(result);
		}

		public void RemoveAllPoints()
		{
			// Removes every child of this item, that is, every configured point under it.
			Boolean result = ACourierDNPDll.CourierDnpRemoveAllChildren(mlItemId, mlFileId) != 0;
			Debug.Assert(result);
		}

		/// <summary>
		/// The points of the data model this item can configure, each with its Mpi, description
		/// and whether it fits the current model.
		/// </summary>
		public unsafe List<Dnp3Point> GetMasterPointsList()
		{
			List<Dnp3Point> list = new List<Dnp3Point>();
			// Walks the master children from 0 to the count the bridge gives; ix is a position in
			// the list, and the Mpi comes back from the bridge per position.
			int count = ACourierDNPDll.CourierDnpGetMasterChildrenCount(mlItemId, mlFileId);
			for (int ix = 0; ix < count; ix++)
			{
				int mpi = ACourierDNPDll.CourierDnpGetMasterChildIndex(ix, mlItemId, mlFileId);
				Dnp3Point point = new Dnp3Point(mpi, ToString(ACourierDNPDll.CourierDnpGetMasterChildAtDesc(ix, mlItemId, mlFileId)));
				CourierDnpBool unfitted = new CourierDnpBool();
				// Unfitted is set only when the query returns 0; otherwise it keeps the value the
				// Dnp3Point constructor gave it.
				if (ACourierDNPDll.CourierDnpIsMasterChildUnfitted(mpi, mlItemId, mlFileId, &unfitted) == 0)
					point.Unfitted = unfitted.value != 0;
				list.Add(point);
			}
			return list;
		}

		public List<Dnp3PointBinaryInput> GetBinaryInputPointsList()
		{
			return GetConfiguredPoints<Dnp3PointBinaryInput>();
		}

		public List<Dnp3PointBinaryOutput> GetBinaryOutputPointsList()
		{
			return GetConfiguredPoints<Dnp3PointBinaryOutput>();
		}

		public List<Dnp3PointCounter> GetCounterPointsList()
		{
			return GetConfiguredPoints<Dnp3PointCounter>();
		}

		public List<Dnp3PointAnalogInput> GetAnalogInputPointsList()
		{
			return GetConfiguredPoints<Dnp3PointAnalogInput>();
		}

		/// <summary>
		/// Configures the master point under this item, before the configured point given (-1: at
		/// the end); null when the library refuses it.
		/// </summary>
		public Dnp3PointConfigured CreatePoint(Dnp3Point master, int cpiBefore)
		{
			int cpi = ACourierDNPDll.CourierDnpInsertMasterItemAt(master.Mpi, mlItemId, cpiBefore, mlFileId);
			// A negative Cpi means the bridge did not insert the point, and nothing is read.
			if (cpi < 0)
				return null;
			return ReadPoint(cpi);
		}

		/// <summary>
		/// Replaces the configured points of this item by the list, in its order.
		/// </summary>
		public void SetPoints(List<Dnp3PointConfigured> points)
		{
			// The points are appended in list order after all children are removed, the same way
			// the Restore methods work.
			RemoveAllPoints();
			foreach (Dnp3PointConfigured point in points)
				InsertPoint(point, -1);
		}

		public unsafe bool HasUnfittedPoints()
		{
			CourierDnpBool resp = new CourierDnpBool();
			// True only when the query succeeds (returns 0) and the flag it fills is nonzero.
			return ACourierDNPDll.CourierDnpHasUnfittedChildren(mlItemId, mlFileId, &resp) == 0 && resp.value != 0;
		}

		#endregion

		#region ISetting Members

		/// <summary>
		/// A new empty collection on every read.
		/// </summary>
		public virtual ReadOnlyCollection<ISetting> DependentSettings //ISetting members
		{
			// no implementation
			get { return new ReadOnlyCollection<ISetting>(new List<ISetting>()); }
		}

		public virtual string DefaultValue //ISetting members
		{
			get { return string.Empty; }
			set {  /* no implementation */ }
		}

		#endregion

		#region private implementation

		/// <summary>
		/// Child ids are read from position 0 upward until the bridge returns a negative id.
		/// ReadPoint picks the class from this item's Type, so the cast filters by kind:
		/// GetCounterPointsList on a binary-input item returns an empty list.
		/// </summary>
		private List<T> GetConfiguredPoints<T>() where T : Dnp3PointConfigured
		{
			List<T> list = new List<T>();
			for (int ix = 0; ; ix++)
			{
				int cpi = ACourierDNPDll.CourierDnpGetItemChildId(ix, mlItemId, mlFileId);
				if (cpi < 0)
					break;
				T point = ReadPoint(cpi) as T;
				if (point != null)
					list.Add(point);
			}
			return list;
		}

		/// <summary>
		/// The configured point of an item, of the kind this item's list holds.
		/// </summary>
		private unsafe Dnp3PointConfigured ReadPoint(int cpi)
		{
			CourierDnpItemDesc desc = new CourierDnpItemDesc();
			// The result of the descriptor read is not checked; null name and unit pointers become
			// empty strings through ToString.
			ACourierDNPDll.CourierDnpGetItemDesc(cpi, mlFileId, &desc);
			string name = ToString(desc.name);
			string unit = ToString(desc.unit);
			int mpi = ACourierDNPDll.CourierDnpGetMasterIndex(cpi, mlFileId);
			string text = string.Empty;
			CourierDnpItemValue itemValue = new CourierDnpItemValue();
			if (GetItemValue(cpi, ref itemValue))
			{
				// The text is copied into a managed string before CourierDnpDestroyValueStr
				// releases the bridge's value data.
				text = ToString(itemValue.text);
				ACourierDNPDll.CourierDnpDestroyValueStr(&itemValue);
			}
			Dnp3PointConfigured point;
			// The switch uses this item's Type, not the child's, so all children of one item get
			// the same class. Analog limits are parsed from the child's descriptor, and text that
			// cannot be parsed gives 0.
			switch (Type)
			{
				case ISetting.tagDataType.eCourierDNP3NodeBinaryInputs:
					point = new Dnp3PointBinaryInput(cpi, mpi, name, text);
					break;
				case ISetting.tagDataType.eCourierDNP3NodeBinaryOutputs:
					point = new Dnp3PointBinaryOutput(cpi, mpi, name);
					break;
				case ISetting.tagDataType.eCourierDNP3NodeCounters:
					point = new Dnp3PointCounter(cpi, mpi, name, unit);
					break;
				case ISetting.tagDataType.eCourierDNP3NodeAnalogInputs:
					Dnp3PointAnalogInput analogInput = new Dnp3PointAnalogInput(cpi, mpi, name, unit, text);
					analogInput.SetLimits(GetFloatFromString(ToString(desc.minValue)), GetFloatFromString(ToString(desc.maxValue)), GetFloatFromString(ToString(desc.step)));
					point = analogInput;
					break;
				default:
					point = new Dnp3PointConfigured(cpi, mpi, name);
					break;
			}
			// Overwrites the constructor defaults for class, deadband, display and frozen with the
			// configuration stored in the bridge.
			GetPoint(point);
			return point;
		}

		/// <summary>
		/// Pins the caller's struct so the bridge can fill it in place; true only when the bridge
		/// returns 0.
		/// </summary>
		private unsafe bool GetItemDesc(ref CourierDnpItemDesc desc)
		{
			fixed (CourierDnpItemDesc* pDesc = &desc)
			{
				return ACourierDNPDll.CourierDnpGetItemDesc(mlItemId, mlFileId, pDesc) == 0;
			}
		}

		/// <summary>
		/// Works for any item id, either this item or a child. On success the caller must release
		/// the result with CourierDnpDestroyValueStr, as ReadPoint and GetPoint do.
		/// </summary>
		private unsafe bool GetItemValue(int lItemId, ref CourierDnpItemValue itemValue)
		{
			fixed (CourierDnpItemValue* pValue = &itemValue)
			{
				return ACourierDNPDll.CourierDnpGetItemValueStr(lItemId, mlFileId, pValue) == 0;
			}
		}

		private static unsafe string ToString(sbyte* text)
		{
			// Reads a null-terminated 8-bit string; a null pointer gives an empty string instead
			// of an exception.
			return text == null ? string.Empty : new string(text);
		}

		/// <summary>
		/// The value text of the item; for presentation an enumerated value shows its text.
		/// </summary>
		private unsafe string GetValueString(bool presentation)
		{
			// If the value is "2" and the index texts are Off, On and Auto, the presentation is
			// "Auto". A value of "5", or one that is not a number, is returned unchanged.
			string value = ToString(ACourierDNPDll.CourierDnpGetItemValue(mlItemId, mlFileId));
			if (presentation)
			{
				ReadOnlyCollection<string> texts = IndexStrings;
				int index;
				if (texts != null && int.TryParse(value, out index) && index >= 0 && index < texts.Count)
					return texts[index];
			}
			return value;
		}

		/// <summary>
		/// Adds a configured point under this item, before the item given (-1: at the end), and
		/// writes its configuration.
		/// </summary>
		private void InsertPoint(Dnp3PointConfigured point, int lBeforeItemId)
		{
			// The point's Cpi is replaced by the new child's id, so SetPoint writes to the child
			// just created.
			point.Cpi = ACourierDNPDll.CourierDnpInsertMasterItemAt(point.Mpi, mlItemId, lBeforeItemId, mlFileId);
			SetPoint(point);
		}

		/// <summary>
		/// Writes the configuration of a point to its item.
		/// </summary>
		private unsafe void SetPoint(Dnp3PointConfigured point)
		{
			// A fresh struct: only the fields that belong to the point's class are set, and all
			// others keep their default values.
			CourierDnpItemValue itemValue = new CourierDnpItemValue();
			itemValue.masterIndex = point.Mpi;
			Dnp3PointConfiguredWithClass withClass = point as Dnp3PointConfiguredWithClass;
			if (withClass != null)
				itemValue.classId = withClass.Class;
			Dnp3PointAnalogInput analogInput = point as Dnp3PointAnalogInput;
			if (analogInput != null)
			{
				itemValue.deadband = analogInput.Deadband;
				itemValue.displayId = analogInput.Display;
			}
			Dnp3PointCounter counter = point as Dnp3PointCounter;
			if (counter != null)
				itemValue.frozen = counter.Frozen ? 1 : 0;
			ACourierDNPDll.CourierDnpSetItemValueStr(point.Cpi, mlFileId, &itemValue);
		}

		/// <summary>
		/// Reads the configuration of a point back from its item.
		/// </summary>
		private unsafe void GetPoint(Dnp3PointConfigured point)
		{
			CourierDnpItemValue itemValue = new CourierDnpItemValue();
			// If the read fails, the point is left untouched and nothing needs releasing.
			if (!GetItemValue(point.Cpi, ref itemValue))
				return;
			Dnp3PointConfiguredWithClass withClass = point as Dnp3PointConfiguredWithClass;
			if (withClass != null)
				withClass.Class = itemValue.classId;
			Dnp3PointAnalogInput analogInput = point as Dnp3PointAnalogInput;
			if (analogInput != null)
			{
				analogInput.Deadband = itemValue.deadband;
				analogInput.Display = itemValue.displayId;
			}
			Dnp3PointCounter counter = point as Dnp3PointCounter;
			if (counter != null)
				counter.Frozen = itemValue.frozen != 0;
			ACourierDNPDll.CourierDnpDestroyValueStr(&itemValue);
		}

		/// <summary>
		/// Parses with '.' as the decimal separator, whatever the current culture: "0.25" gives
		/// 0.25. Text that fails to parse, including an empty string, gives 0.
		/// </summary>
		private float GetFloatFromString(string sValue)
		{
			System.Globalization.NumberFormatInfo numberFormatInfo;
			float fValue;

			numberFormatInfo = new System.Globalization.NumberFormatInfo();
			numberFormatInfo.NumberDecimalSeparator = ".";

			fValue = 0.0f;
			try
			{
				fValue = System.Convert.ToSingle(sValue, numberFormatInfo);
			}
			catch(System.FormatException) 
			{
				Debug.WriteLine(" * GetSingleFromString() ERROR : Format Exception");
			}
			catch(System.OverflowException)       
			{
				Debug.WriteLine(" * GetSingleFromString() ERROR : Overflow Exception");
			}

			return fValue;
		}

		/// <summary>
		/// Same parsing as GetFloatFromString, but to double.
		/// </summary>
		private double GetDoubleFromString(string sValue)
		{
			System.Globalization.NumberFormatInfo numberFormatInfo;
			double dblValue;

			numberFormatInfo = new System.Globalization.NumberFormatInfo();
			numberFormatInfo.NumberDecimalSeparator = ".";

			dblValue = 0.0f;
			try
			{
				dblValue = System.Convert.ToDouble(sValue, numberFormatInfo);
			}
			catch(System.FormatException) 
			{
				Debug.WriteLine(" * GetDoubleFromString() ERROR : Format Exception");
			}
			catch(System.OverflowException)       
			{
				Debug.WriteLine(" * GetDoubleFromString() ERROR : Overflow Exception");
			}

			return dblValue;
		}

		#endregion

		#region IDisposable Members

		/// <summary>
		/// Both branches only forward the flag to the base Dispose, inside a finally block.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
		{
			if (bDisposing)
			{
				try {
				} finally {
					base.Dispose(true);
				}
			}
			else
			{
				try {
				} finally {
					base.Dispose(false);
				}
			}
		}

		#endregion
	}
}
