/*
 * Converts between absolute and relative URIs. ToRelative keeps a relative URI's original text, or
 * takes the path and query of an absolute one. ToAbsolute resolves that text against a base and
 * returns an unescaped local path.
 */
using System;

namespace Lorvenia.Data.Extensions
{
	public static class UriExtensions
	{
		public static string ToRelative(this Uri uri)
		{
			if (!uri.IsAbsoluteUri)
			{
				return uri.OriginalString;
			}
			else
			{
				return uri.PathAndQuery;
			}
		}
		public static string ToAbsolute(this Uri uri, string baseUrl)
		{
			Uri baseUri = new Uri(baseUrl);
			return uri.ToAbsolute(baseUri);
		}
		public static string ToAbsolute(this Uri uri, Uri baseUri)
		{
			string relativeUrl = uri.ToRelative();
			if (Uri.TryCreate(baseUri, relativeUrl, out Uri tempUri))
			{
				return Uri.UnescapeDataString(tempUri.LocalPath);
			}
			else if (!uri.IsAbsoluteUri)
			{
				return null;
			}
			else
			{
				return uri.LocalPath;
			}
		}
	}
}
