/*
 * Turns a setting element into a container whose children are added, cleared, and reached by
 * position.
 */
using System.Runtime.InteropServices;

namespace Studio.Data.Driver
{
	public interface ISettingsCollection : ISettingElement
	{
		#region Methods

		/// <summary>
		/// The bool result crosses as one byte.
		/// </summary>
		[return:
			MarshalAs(UnmanagedType.U1)]
		bool AddChild(ISettingElement element);

		void Clear();

		int IndexOf(ISettingElement element);

		ISettingElement GetChild(int idx);

		#endregion

		#region Properties

		int Count
		{
			get;
		}

		int Column
		{
			get;
		}

		#endregion
	}
}
