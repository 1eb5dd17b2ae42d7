/*
 * Keeps a list of compatible model items whose Clear disposes each non-null item before emptying
 * the list; this Clear hides List.Clear, so only calls through this type dispose.
 */
namespace Studio.Data.Driver.File.Modbus
{
	using System;
	using System.Collections.Generic;
	using System.Reflection;

	[DefaultMember("Item")]
	public class ACompatibleModels : List<ACompatibleModelItem>
	{
		// Methods
		public void Clear()
		{
			IDisposable disposable;
			List<ACompatibleModelItem>.Enumerator enumerator = this.GetEnumerator();
			if (!enumerator.MoveNext())
			{
				base.Clear();
				return;
			}
			do
			{
				disposable = enumerator.Current;
				// Null entries are skipped rather than disposed.
				if (disposable == null)
				{
					continue;
				}
				disposable.Dispose();
			}
			while (enumerator.MoveNext());
			base.Clear();
		}
	}
}
