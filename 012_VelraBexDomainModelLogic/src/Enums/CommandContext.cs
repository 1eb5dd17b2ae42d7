/*
 * Two command contexts with fixed values: Normal is 0 and TransformationCommand is 1.
 */
namespace VelraBex.DomainModel.Logic.Enums
{
    public enum CommandContext
    {
        Normal = 0,
        TransformationCommand = 1
    }
}
