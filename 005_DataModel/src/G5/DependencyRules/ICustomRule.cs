/*
 * A custom dependency rule named by ItemName and set up against a parameter database through Init.
 */
namespace DataModel.G5.DependencyRules
{
    public interface ICustomRule
    {
        string ItemName { get; set; }
        void Init(IParameterDB parameterDb);
    }
}
