/*
 * Lifts the base folder's restrictions: the folder can be copied, deleted and renamed. Its
 * description is read from and written straight to the underlying data and is shown under
 * Configuration.
 */
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class UserDataFolderProxy : AbstractFileFolderProxy
	{
		public override string TypeName
		{
			get
			{
				return LanguageResources.GetString("UserDataFolder");
			}
		}
		public override bool CanCopy
		{
			get
			{
				return true;
			}
		}
		public override bool CanDelete
		{
			get
			{
				return true;
			}
		}
		public override bool CanEditDescription
		{
			get
			{
				return true;
			}
		}
		public override bool CanEditName
		{
			get
			{
				return true;
			}
		}
		[Browsable(true), GlobalizedCategory("Configuration"), GlobalizedDisplayName("Comment"), GlobalizedDescription("Comment")]
		public override string Description
		{
			get
			{
				return base.Data.Description;
			}
			set
			{
				base.Data.Description = value;
			}
		}
		/// <summary>
		/// ReadOnly(false) reopens the name for editing in the property grid, where the base class
		/// marks it read-only.
		/// </summary>
		[ReadOnly(false)]
		public override string Name
		{
			get
			{
				return base.Name;
			}
		}
		public UserDataFolderProxy(DataFileFolder element) : base(element)
		{
		}
		/// <summary>
		/// Ignores the operation code: every operation is allowed exactly when IsSupported is set.
		/// </summary>
		public override bool IsOperationSupported(int operation)
		{
			return base.IsSupported;
		}
	}
}
