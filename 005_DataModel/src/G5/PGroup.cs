using System.Linq;

namespace DataModel.G5
{
    /// <summary>
    /// A view (group) of the parameter database: its parameters are the children of VS_Parameter.
    /// </summary>
    public class PGroup
    {
        public PGroup(Parameter vsParameter, ParameterFlag viewType = ParameterFlag.NULL)
        {
            VS_Parameter = vsParameter;
            ViewType = viewType;
        }

        public Parameter VS_Parameter { get; }

        public ParameterFlag ViewType { get; set; }

        /// <summary>
        /// Folder path the view is listed under in the menu.
        /// </summary>
        public string Folder { get; set; }

        public bool IsHidden { get; set; }

        /// <summary>
        /// The communication-side object of the view (its menu item).
        /// </summary>
        public object CommObject { get; set; }

        /// <summary>
        /// Read-only when none of its parameters can be written.
        /// </summary>
        public bool IsReadOnly() => VS_Parameter.ChildItems.Where(p => !p.IsLiteral).All(p => !p.CanBeWritten);

        public override string ToString() => VS_Parameter?.ItemName;
    }
}
