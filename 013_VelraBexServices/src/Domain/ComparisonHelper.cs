/*
 * Classifies parameter groups by their ParameterFlag view type or group name for comparison and
 * copying. Its checks are membership tests against fixed arrays, and it can also find where matrix
 * entries begin among a DBItem's children.
 */
using System.Linq;
using DataModel.G5;
using RelayCom.VepsetStack;

namespace VelraBex.Services.Domain
{
	public class ComparisonHelper
	{
		private static readonly ParameterFlag[] notCopyableViewTypes = { ParameterFlag.ReadOnly, ParameterFlag.Hidden, ParameterFlag.HiddenVisible, ParameterFlag.WriteOnly,
			ParameterFlag.SmartSetup, ParameterFlag.Menu, ParameterFlag.SmartTool };

		private static readonly ParameterFlag[] matrixViewTypes = { ParameterFlag.BinaryList, ParameterFlag.Checkbox, ParameterFlag.CheckboxMatrix, ParameterFlag.CheckboxList };

		public static bool IsNotCopyableGroup(ParameterFlag viewType)
		{ 
			return notCopyableViewTypes.Contains(viewType);
		}

		/// <summary>
		/// True if the view type is one of the matrix view types, or if the name exactly matches
		/// one of the sixteen "*MINIMTX" names.
		/// </summary>
		public static bool IsMatrixGroup(ParameterFlag viewType, string groupName)
		{
			return IsMatrixViewType(viewType) || matrixGroupNames.Contains(groupName);
		}

		public static bool IsMatrixViewType(ParameterFlag viewType)
		{
			return matrixViewTypes.Contains(viewType);
		}

		/// <summary>
		/// Returns the index of the first child that is a literal with value 0x21. If no child
		/// matches, it returns 0, the same as a match at the first child.
		/// </summary>
		public static int GetMatrixStartIndex(DBItem dbParent)
		{
			for (int i = 0; i < dbParent.GetChildCount(); i++)
			{
				var gameItemChild = dbParent.GetChild(i);
				if (gameItemChild.IsLiteral && gameItemChild.LiteralValue == 0x21)
				{
					return i;
				} 
			}

			return 0;
		}

		public static readonly string[] matrixGroupNames = { "*MINIMTX1", "*MINIMTX2", "*MINIMTX3", "*MINIMTX4", "*MINIMTX5", "*MINIMTX6",
			"*MINIMTX7", "*MINIMTX8", "*MINIMTX9", "*MINIMTX10", "*MINIMTX11", "*MINIMTX12", "*MINIMTX13", "*MINIMTX14", "*MINIMTX15", "*MINIMTX16" };
	}
}
