/*
 * Passes only non-null setting elements whose Visible flag is true, and reads no stored user
 * setting to decide whether it is on.
 */
using Melrovex.Common;
using Studio.Data.Driver;
using Studio.Data.Driver.File;

namespace Studio.View.Module.Document
{
	internal class OnlyVisibleSettingElementsFilter : ConstantFilter<ISettingElement>
	{
		#region Properties

		public override bool IsExclusive
		{
			get { return true; }
		}

		#endregion //Properties

		#region Methods
		public override bool IsApplicable(ISettingElement element)
		{
			return element != null && element.Visible;
		}

		#endregion //Methods
	}
}
