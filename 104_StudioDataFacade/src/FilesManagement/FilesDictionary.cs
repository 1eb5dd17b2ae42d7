using System.Collections.Generic;
using System.Windows.Forms;
using Studio.Data.Library;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Part of backup of open files, contain a collection of pairs (file proxy, form with files view).
	/// </summary>
    public class FilesDictionary : Dictionary<IFileProxy, Form>
	{
		#region Public methods (dictionary extensions) -------------------------

		/// <summary>
		/// Adds dummy file proxy .
		/// </summary>
		/// <param name="path">Path pointing to non-existing file.</param>
		/// <param name="form">The form with file view.</param>
		/// <returns>Created proxy with dummy path.</returns>
		public IFileProxy AddDummy(string path, Form form)
		{
			DummyFileProxy proxy = new DummyFileProxy(path);
			// Dictionary.Add throws if this proxy instance is already a key. A second proxy with
			// the same path is not detected here.
			Add(proxy, form);
			return proxy;
		}

		/// <summary>
		/// Checks given proxy in collection.
		/// </summary>
		/// <param name="path">The path to be cheched.</param>
		/// <returns>True, if there is given proxy in collection. False, if not.</returns>
		public bool Contains(string path)
		{
            // Lookup is by exact, case-sensitive path and not by proxy identity, so two different
            // proxies with the same path count as the same entry.
            foreach (IFileProxy proxy in Keys)
			{
				if (proxy.Path == path)
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Checks given proxy in collection.
		/// </summary>
		/// <param name="proxy">The proxy to be checked.</param>
		/// <returns>True, if there is given proxy in collection. False, if not.</returns>
		public bool Contains(IFileProxy proxy)
		{
			if (proxy == null)
			{
				return false;
			}

			return Contains(proxy.Path);
		}

		/// <summary>
		/// Gets the form for given proxy.
		/// </summary>
		/// <param name="proxy">The proxy to use.</param>
		/// <returns>Form with files view belongs to given file proxy.</returns>
		public Form Get(IFileProxy proxy)
		{
			foreach (IFileProxy p in Keys)
			{
				// A null proxy throws here, unlike Contains(IFileProxy), which returns false for
				// null.
				if (p.Path == proxy.Path)
				{
					return this[p];
				}
			}

			return null;
		}

		/// <summary>
		/// Removes given proxy from collection.
		/// </summary>
		/// <param name="proxy">The proxy to be removed.</param>
		public void Delete(IFileProxy proxy)
		{
			foreach (IFileProxy p in Keys)
			{
				// Only the first key with a matching path is removed. Returning right after Remove
				// keeps the Keys enumeration from being used after the dictionary changes.
				if (p.Path == proxy.Path)
				{
					Remove(p);
					return;
				}
			}
		}

		#endregion
	} //-- FilesDictionary
} //-- Studio.Data.Facade.FilesManagement
