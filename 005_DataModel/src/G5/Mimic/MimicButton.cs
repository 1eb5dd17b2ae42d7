namespace DataModel.G5.Mimic
{
    /// <inheritdoc />
    public class MimicButton:Component
    {
    }
}
