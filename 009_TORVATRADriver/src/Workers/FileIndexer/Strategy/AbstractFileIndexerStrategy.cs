/*
 * Base for the indexing strategies: it holds the owning background operation and the root
 * directory, and walks a directory tree depth-first, passing each file to a per-format override.
 * Subdirectories are visited before the files of the current directory. Each loop checks the
 * owner's cancellation flag before every entry.
 */
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface;
using Melrovex.Globalization;
using System.Collections.Generic;
using System.IO;
using Directory = System.IO.Directory;

namespace TORVATRA.Driver.Workers.FileIndexer.Strategy
{
	public abstract class AbstractFileIndexerStrategy
	{
		private BackgroundOperation mOwner;
		private string mRootDirectory;

		public BackgroundOperation Owner
		{
			get { return mOwner; }
			protected set { mOwner = value; }
		}

		protected string RootDirectory
		{
			get
			{
				// Fails fast with SourceDriverStrategyException on a null or empty root, before
				// any path is built from it.
				if (string.IsNullOrEmpty(mRootDirectory))
					throw new SourceDriverStrategyException("mRootDirectory not set");

				return mRootDirectory;
			}
			set
			{
				mRootDirectory = value;

				
				// Setting the root counts every file beneath it, recursively, and reports that
				// count as the user state of progress 0. Owner must already be set, which is why
				// derived constructors assign Owner first.
				var indexCount = Directory.GetFiles(mRootDirectory, "*", SearchOption.AllDirectories).Length;
				Owner.ReportProgress(0, indexCount);
			}
		}


		// members

		protected object thisLock = new object();

		// methods
		protected AbstractFileIndexerStrategy()
		{
		}

		/// <summary>
		/// Assigns the fields directly, so this constructor skips the setter's file count and
		/// progress report.
		/// </summary>
		protected AbstractFileIndexerStrategy(string rootDirectory, BackgroundOperation owner)
			: this()
		{
			mRootDirectory = rootDirectory;
			mOwner = owner;
		}

		protected void GetListRecurent(DirectoryInfo directory, List<IElement> elementList)
		{
			if (directory == null)
				return;

			// subdirectory!
			foreach (var dirInDir in directory.GetDirectories())
			{
				if (Owner.CancellationPending)
					return;

				GetListRecurent(dirInDir, elementList);
			}

			// fajlovi
			foreach (var fileInDir in directory.GetFiles())
			{
				if (Owner.CancellationPending)
					return;

				// Progress value 1 carries the localized "ScanningFile" text followed by the file
				// name.
				Owner.ReportProgress(1, LanguageResources.GetString("ScanningFile") + fileInDir.Name);
				GetListRecurent(fileInDir, elementList);
			}
		}

		/// <summary>
		/// Does nothing by default; each derived strategy decides which files become model files.
		/// </summary>
		protected virtual void GetListRecurent(FileInfo file, List<IElement> elementList)
		{ }
	}
}
