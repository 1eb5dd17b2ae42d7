/*
 * Presents a DataFileFolder as a read-only property-grid item. Copying, deleting and editing the
 * name or description are all refused, the description is always empty, and the item shows its
 * element count and extension filter. Subclasses supply the display name and IsOperationSupported.
 * GetNextFileName proposes a file name in the folder's path that no current element already uses.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public abstract class AbstractFileFolderProxy : GenericElementProxy<DataFileFolder>, IFileFolderProxy, IElementProxy<DataFileFolder>, IElementProxy
	{
		private const string ExtensionsSeparator = ";";
		public override string TypeName
		{
			get
			{
				return LanguageResources.GetString("Folder");
			}
		}
		public override bool CanCopy
		{
			get
			{
				return false;
			}
		}
		public override bool CanDelete
		{
			get
			{
				return false;
			}
		}
		public override bool CanEditDescription
		{
			get
			{
				return false;
			}
		}
		public override bool CanEditName
		{
			get
			{
				return false;
			}
		}
		/// <summary>
		/// Flags set by callers and hidden from the property grid; the subclasses'
		/// IsOperationSupported reads IsSupported.
		/// </summary>
		[Browsable(false)]
		public bool IsSupported
		{
			get;
			set;
		}
		[Browsable(false)]
		public bool IsInitialized
		{
			get;
			set;
		}
		[Browsable(false)]
		public bool IsValidated
		{
			get;
			set;
		}
		[ReadOnly(true)]
		public override string Name
		{
			get
			{
				return base.Name;
			}
		}
		[Browsable(false)]
		public override string Description
		{
			get
			{
				return string.Empty;
			}
		}
		[GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("Count"), GlobalizedDescription("Count")]
		public int FilesCount
		{
			get
			{
				return base.Data.Elements.Count;
			}
		}
		[GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("ExtensionType"), GlobalizedDescription("ExtensionType")]
		public string Extensions
		{
			get
			{
				return base.TypedData.Filter;
			}
		}
		protected AbstractFileFolderProxy(DataFileFolder element) : base(element)
		{
		}
		public abstract bool IsOperationSupported(int operation);
		/// <summary>
		/// Takes the extension from the first entry of the ';'-separated filter and drops its
		/// leading dot: a filter of "*.cfg;*.txt" gives "cfg", and an empty filter gives no
		/// extension at all.
		/// </summary>
		public string GetNextFileName()
		{
			string[] array = this.Extensions.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
			StringBuilder stringBuilder = new StringBuilder();
			if (array != null && array.Length > 0)
			{
				stringBuilder.Append(System.IO.Path.GetExtension(array[0]));
				if (stringBuilder.Length > 0 && stringBuilder[0] == '.')
				{
					stringBuilder.Remove(0, 1);
				}
			}
			int num = 0;
			string text = string.Empty;
			bool flag;
			// Asks FileUtilities for a candidate, feeding the counter it hands back into the next
			// request. It repeats while any element of the folder already has that file name,
			// compared case-insensitively. Every element is cast to DataFile, so an element of
			// another type throws.
			do
			{
				flag = false;
				text = FileUtilities.GetNextFileName(base.Path, string.Empty, stringBuilder.ToString(), num, out num, true);
				string fileName = System.IO.Path.GetFileName(text);
				foreach (IElement element in base.TypedData.Elements)
				{
					if (((DataFile)element).Name.Equals(fileName, StringComparison.OrdinalIgnoreCase))
					{
						flag = true;
						break;
					}
				}
			}
			while (flag);
			return text;
		}
		public virtual void Validate()
		{
		}
	}
}
