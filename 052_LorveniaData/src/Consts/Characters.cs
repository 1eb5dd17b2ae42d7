/*
 * Named character constants for punctuation, brackets and whitespace, so code can refer to a
 * delimiter by name instead of a literal.
 */
namespace Lorvenia.Data.Consts
{
	public class Characters
	{
		public const char Dot = '.';
		public const char Asterisk = '*';
		public const char Comma = ',';
		public const char Slash = '/';
		public const char BraceBracketOpen = '{';
		public const char BraceBracketClose = '}';
		public const char SimpleBracketOpen = '(';
		public const char SimpleBracketClose = ')';
		public const char Space = ' ';
		public const char LessThan = '<';
		public const char GreaterThan = '>';
		public const char Colon = ':';
		public const char DoubleQuote = '"';
		/// <summary>
		/// The C# escape makes this one backslash character, not two.
		/// </summary>
		public const char Backslash = '\\';
		public const char Pipe = '|';
		public const char QuestionMark = '?';
		public const char Minus = '-';
		public const char Semicolon = ';';
		public const char At = '@';
		public const char Tab = '\t';
		public const char CarriageReturn ='\r';
		public const char Underscore ='_';
	}
}
