/*
 * Sealed holder pairing a Description string with a ComponentsFitted string.
 */
namespace Studio.Data.Model
{
	public sealed class DVEntry
	{
		#region Public Properties

        public string Description { get; set; }
				
        public string ComponentsFitted { get; set; }	
		
		#endregion
	}
}
