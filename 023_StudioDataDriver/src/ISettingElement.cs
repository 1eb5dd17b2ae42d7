/*
 * Declares what settings and setting collections have in common: a name, description, generic id,
 * parent link, and flags for group, modification, template state and visibility. A collection can
 * serve as any element's parent.
 */
using System.Runtime.InteropServices;

namespace Studio.Data.Driver
{
	public interface ISettingElement
	{
		#region Properties

		string Description
		{
			get;
			set;
		}

		int GenericId
		{
			get;
		}

		bool IsGroup
		{
			// U1 makes each bool cross to unmanaged code as a single byte.
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		bool IsModified
		{
			[param:
				MarshalAs(UnmanagedType.U1)]
			set;
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		bool IsTemplate
		{
			[param:
				MarshalAs(UnmanagedType.U1)]
			set;
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		bool IsTemplateModified
		{
			[param:
				MarshalAs(UnmanagedType.U1)]
			set;
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		string Name
		{
			get;
			set;
		}

		ISettingElement Parent
		{
			get;
			set;
		}

		bool Visible
		{
			[return:
				MarshalAs(UnmanagedType.U1)]
			get;
		}

		#endregion
	}
}
