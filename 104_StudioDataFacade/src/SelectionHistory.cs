using System.Collections.Generic;
using Studio.Data.Library;

namespace Studio.Data.Facade
{
	/// <summary>
	/// The elements selected in the facade, oldest first.
	/// </summary>
	public class SelectionHistory : List<IElementProxy>
	{
	}
}
