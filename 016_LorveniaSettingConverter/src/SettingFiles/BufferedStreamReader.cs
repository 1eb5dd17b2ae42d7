/*
 * A StreamReader that keeps the last line read and can return it once more, so a parser can push
 * back a line it looked at but did not consume; Line counts the lines fetched.
 */
using System.IO;
using System.Text;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class BufferedStreamReader : StreamReader
    {
        public long Position
        {
            get { return BaseStream.Position; }
        }

        public long Length
        {
            get { return BaseStream.Length; }
        }

        public string CurrentLine { get; private set; }

        public bool ReuseCurrentLine { get; set; }

        public int Line { get; private set; }

        public BufferedStreamReader(string path, Encoding encoding)
            : base(path, encoding)
        {
        }

        public override int Peek()
        {
            return base.Peek();
        }

        public override string ReadLine()
        {
            // A reused line is neither read again nor counted, and the flag clears so the line is
            // returned only once.
            if (ReuseCurrentLine)
            {
                ReuseCurrentLine = false;
            }
            else
            {
                CurrentLine = base.ReadLine();
                Line++;
            }

            return CurrentLine;
        }
    }
}
