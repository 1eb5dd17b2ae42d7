using System;

namespace Studio.Data.Driver.File.Iec103
{
	public partial class AIec103LangDesc
	{
		/// <summary>
		/// The data model file of this language, as the bridge names it; empty when it has none.
		/// </summary>
		public override String HeaderDescription
		{
			get
			{
				if (Parent == null || Parent.Parent == null)
				{
					return String.Empty;
				}
				return AIec103File.GetDataModelFullName(Parent.Parent.Name, Parent.Name, Name);
			}
		}
	}
}
