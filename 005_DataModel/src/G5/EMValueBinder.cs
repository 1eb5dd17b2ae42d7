namespace DataModel.G5
{
    /// <summary>
    /// Binder of a permanent parameter shown in the measurement overview.
    /// </summary>
    public class EMValueBinder : ValueBinder
    {
        public EMValueBinder(Parameter parameter, int valueIndex = 0) : base(parameter, valueIndex)
        {
        }
    }
}
