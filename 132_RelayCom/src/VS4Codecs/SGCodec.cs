using System.Collections.Generic;
using DataModel.G5;
using RelayCom.VepsetStack;

namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// One parameter of a setting group view, with the value index per setting group.
    /// </summary>
    public class SGParameter
    {
        public SGParameter(Parameter parameter)
        {
            Parameter = parameter;
        }

        public Parameter Parameter { get; }

        /// <summary>
        /// The parameter's value binders, one per setting group.
        /// </summary>
        public List<object> Values { get; } = new List<object>();
    }

    public class SGParameters
    {
        public List<SGParameter> Parameters { get; } = new List<SGParameter>();
    }

    /// <summary>
    /// Decodes the parameters of a setting group section: from startIndex to the next literal.
    /// </summary>
    public static class SGCodec
    {
        public static SGParameters ParseSettingGroup(DBItem groupItem, int startIndex, out int endIndex)
        {
            var result = new SGParameters();
            endIndex = startIndex;
            if (groupItem == null)
            {
                return result;
            }

            for (int i = startIndex + 1; i < groupItem.GetChildCount(); i++)
            {
                var child = groupItem.GetChild(i);
                if (child.IsLiteral)
                {
                    break;
                }

                var sgParameter = new SGParameter(child.Parameter);
                for (int value = 0; value < child.Parameter.Length; value++)
                {
                    sgParameter.Values.Add(new ValueBinder(child.Parameter, value));
                }

                result.Parameters.Add(sgParameter);
                endIndex = i;
            }

            return result;
        }
    }
}
