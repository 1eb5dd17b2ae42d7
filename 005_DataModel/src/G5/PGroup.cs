namespace DataModel.G5
{
    public class PGroup
    {
    }
}
