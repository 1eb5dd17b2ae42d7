namespace Lorvenia.Data.Models
{
    /// <summary>
    /// A name shown in a list, with the object it stands for.
    /// </summary>
    public class NamedModel
    {
        public string Name { get; set; }

        public object Bag { get; set; }
    }
}
