namespace Studio.Data.Model
{
    /// <summary>
    /// Element container that stores default element.
    /// </summary>
    public interface IHasDefault
    {
        /// <summary>
        /// Default element.
        /// </summary>
        IElement DefaultElement {get;}

    }
}
