/*
 * Two-way binding surface for one Parameter in a view: its value as text or as a boolean, its
 * read-only state, a tooltip and its range, which ChangeRange updates from minimum and maximum
 * strings.
 */
using VelraBex.Infrastructure.Enums;

namespace DataModel.G5
{
    /// <summary>
    /// ValueBinder 为参数查看和修改界面提供 UI-Binding 所需的全部属性，用参数界面双向绑定
    /// </summary>
    public interface IValueBinder
    {
        bool IsBoolean { get; }

        Parameter Parameter { get; set; }

        bool BoolValue { get; set; }

        bool IsReadOnly { get; set; }

        string Tooltip { get; set; }

        RangeType Range { get; }

        string[] RangeOptions { get; }

        string StringValue { get; set; }

        void ChangeRange(string minRange, string maxRange);
    }
}
