/*
 * Describes one document to attach to a request, as either raw bytes or a readable stream, plus
 * the file name sent with it.
 */
using System;
using System.IO;

namespace SR.Client.Contracts.Data
{
	public class DocumentParameter
	{
		public byte[] Bytes { get; set; }
		public Stream Content { get; set; }
		public string FileName { get; set; }

		public static DocumentParameter FromFile(string filePath)
		{
			if (!File.Exists(filePath)) throw new ArgumentException("File not found");

			var fileInfo = new FileInfo(filePath);

			// Only the bare file name is kept, not the directory; the opened stream is left open
			// for the request to read later.
			return new DocumentParameter
			{
				Content = File.OpenRead(filePath),
				FileName = fileInfo.Name
			};
		}
	}
}
