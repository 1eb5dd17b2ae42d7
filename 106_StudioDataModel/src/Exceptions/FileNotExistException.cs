namespace Studio.Data.Model.Exceptions
{
	using System;

	/// <summary>
	///	Thrown when a file does not exist.
	/// </summary>
	[Serializable]
	public class FileNotExistException : Exception
	{
		#region Public Properties
		/// <summary>
		///	Contains the file path.
		/// </summary>
		public string Path { get; private set; }
		#endregion

		#region Constructors
		/// <summary>
		/// The path is kept only in Path; the exception message is the default one.
		/// </summary>
		public FileNotExistException(string path)
		{
			Path = path;
		}
		#endregion
	}
}
