using System;
using System.Globalization;
using System.IO;
using System.Text;

namespace IEC103DotNetDriver.Module
{
    /// <summary>
    /// The C runtime calls of the ported IEC 103 file code, written in managed code. Strings are
    /// char buffers ended by the first '\0' (or by the end of the buffer), as in C.
    /// </summary>
    public static class NativeMethods
    {
        #region Words and bytes

        public static ushort LOWORD(long value)
        {
            return (ushort)(value & 0xFFFF);
        }

        public static ushort HIWORD(long value)
        {
            return (ushort)((value >> 16) & 0xFFFF);
        }

        public static byte LOBYTE(long value)
        {
            return (byte)(value & 0xFF);
        }

        public static byte HIBYTE(long value)
        {
            return (byte)((value >> 8) & 0xFF);
        }

        public static int SizeOf(Array buffer)
        {
            return buffer.Length;
        }

        public static double pow(double x, double y)
        {
            return Math.Pow(x, y);
        }

        #endregion

        #region C strings

        /// <summary>
        /// The text of a C string: the characters before the first '\0'.
        /// </summary>
        public static string TrimEndNullChar(string text)
        {
            if (text == null)
                return null;
            int end = text.IndexOf('\0');
            return end < 0 ? text : text.Substring(0, end);
        }

        public static string TrimEndNullChar(char[] text)
        {
            return text == null ? null : new string(text, 0, strlen(text));
        }

        /// <summary>
        /// The text of a C string without the line ends and blanks at its end.
        /// </summary>
        public static string TrimEndTerminalChars(char[] text)
        {
            return TrimEndTerminalChars(TrimEndNullChar(text));
        }

        public static string TrimEndTerminalChars(string text)
        {
            return text == null ? null : TrimEndNullChar(text).TrimEnd('\r', '\n', ' ', '\t');
        }

        public static int strlen(char[] text)
        {
            if (text == null)
                return 0;
            int end = Array.IndexOf(text, '\0');
            return end < 0 ? text.Length : end;
        }

        public static int strlen(string text)
        {
            return text == null ? 0 : TrimEndNullChar(text).Length;
        }

        public static void strcpy(char[] destination, string source)
        {
            strncpy(destination, source, destination.Length);
            Terminate(destination, strlen(source));
        }

        public static void strcpy(char[] destination, char[] source)
        {
            strcpy(destination, TrimEndNullChar(source));
        }

        /// <summary>
        /// strcpy(&amp;destination[index], &amp;source[offset]): copies the C string from the offset of
        /// the source on into the buffer from the index on, ended with '\0' where there is room.
        /// </summary>
        public static void strcpy(char[] destination, int index, char[] source, int offset)
        {
            string text = offset < source.Length ? TrimEndNullChar(new string(source, offset, source.Length - offset)) : string.Empty;
            int length = Math.Min(text.Length, destination.Length - index);
            text.CopyTo(0, destination, index, length);
            Terminate(destination, index + length);
        }

        /// <summary>
        /// C strncpy: copies up to count characters and pads the rest of the count with '\0'.
        /// </summary>
        public static void strncpy(char[] destination, string source, int count)
        {
            string text = TrimEndNullChar(source) ?? string.Empty;
            count = Math.Min(count, destination.Length);
            for (int i = 0; i < count; i++)
                destination[i] = i < text.Length ? text[i] : '\0';
        }

        public static void strncpy(char[] destination, char[] source, int count)
        {
            strncpy(destination, TrimEndNullChar(source), count);
        }

        /// <summary>
        /// Copies count characters of the source from its index on into the buffer at the
        /// destination index.
        /// </summary>
        public static void strncpy(char[] destination, int destinationIndex, string source, int sourceIndex, int count)
        {
            for (int i = 0; i < count && destinationIndex + i < destination.Length; i++)
                destination[destinationIndex + i] = sourceIndex + i < source.Length ? source[sourceIndex + i] : '\0';
        }

        public static void strncpy(char[] destination, int destinationIndex, char[] source, int sourceIndex, int count)
        {
            strncpy(destination, destinationIndex, new string(source), sourceIndex, count);
        }

        public static void strcpy(char[] destination, char[] source, int offset)
        {
            strcpy(destination, 0, source, offset);
        }

        /// <summary>
        /// Pascal Delete: removes count characters from the index on.
        /// </summary>
        public static void Delete(ref string text, int index, int count)
        {
            if (index < text.Length)
                text = text.Remove(index, Math.Min(count, text.Length - index));
        }

        public static void Delete(ref char[] text, int index, int count)
        {
            string value = new string(text);
            Delete(ref value, index, count);
            text = value.ToCharArray();
        }

        public static void strcat(ref char[] destination, string source)
        {
            string text = TrimEndNullChar(destination) + TrimEndNullChar(source);
            if (text.Length >= destination.Length)
                Array.Resize(ref destination, text.Length + 1);
            strcpy(destination, text);
        }

        public static void strcat(ref char[] destination, char[] source)
        {
            strcat(ref destination, TrimEndNullChar(source));
        }

        public static char[] strdup(string source)
        {
            return (TrimEndNullChar(source) + "\0").ToCharArray();
        }

        public static char[] strdup(char[] source)
        {
            return strdup(TrimEndNullChar(source));
        }

        public static int strcmp(string a, string b)
        {
            return Math.Sign(string.CompareOrdinal(TrimEndNullChar(a), TrimEndNullChar(b)));
        }

        public static int strcmp(char[] a, string b)
        {
            return strcmp(TrimEndNullChar(a), b);
        }

        public static int strcmp(char[] a, char[] b)
        {
            return strcmp(TrimEndNullChar(a), TrimEndNullChar(b));
        }

        public static int _stricmp(string a, string b)
        {
            return Math.Sign(string.Compare(TrimEndNullChar(a), TrimEndNullChar(b), StringComparison.OrdinalIgnoreCase));
        }

        public static int _stricmp(char[] a, char[] b)
        {
            return _stricmp(TrimEndNullChar(a), TrimEndNullChar(b));
        }

        /// <summary>
        /// C atoi: the leading integer of the text (after blanks), 0 when there is none.
        /// </summary>
        public static int atoi(string text)
        {
            return (int)LeadingInteger(text);
        }

        public static int atoi(char[] text)
        {
            return atoi(TrimEndNullChar(text));
        }

        /// <summary>
        /// C atol, as the unsigned long value the callers keep.
        /// </summary>
        public static uint atol(string text)
        {
            return unchecked((uint)LeadingInteger(text));
        }

        private static long LeadingInteger(string text)
        {
            text = (TrimEndNullChar(text) ?? string.Empty).TrimStart();
            int end = 0;
            if (end < text.Length && (text[end] == '-' || text[end] == '+'))
                end++;
            while (end < text.Length && char.IsDigit(text[end]))
                end++;
            long value;
            return long.TryParse(text.Substring(0, end), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out value) ? value : 0;
        }

        public static uint atol(char[] text)
        {
            return atol(TrimEndNullChar(text));
        }

        public static void itoa(int value, ref char[] buffer, int radix)
        {
            string text = radix == 10 ? value.ToString(CultureInfo.InvariantCulture) : System.Convert.ToString(value, radix);
            if (buffer == null || buffer.Length <= text.Length)
                buffer = new char[text.Length + 1];
            strcpy(buffer, text);
        }

        /// <summary>
        /// Removes from the end of the C string the characters of the table, and fills the freed
        /// places with the padding character.
        /// </summary>
        public static void trimRight(ref char[] text, char[] trimmingTable, char paddingChar)
        {
            int length = strlen(text);
            int end = length;
            while (end > 0 && Array.IndexOf(trimmingTable, text[end - 1]) >= 0)
                end--;
            for (int i = end; i < length; i++)
                text[i] = paddingChar;
        }

        /// <summary>
        /// Removes from the start of the C string the characters of the table, moves the rest to
        /// the start and fills the freed places at the end with the padding character.
        /// </summary>
        public static void trimLeft(ref char[] text, char[] trimmingTable, char paddingChar)
        {
            int length = strlen(text);
            int start = 0;
            while (start < length && Array.IndexOf(trimmingTable, text[start]) >= 0)
                start++;
            Array.Copy(text, start, text, 0, length - start);
            for (int i = length - start; i < length; i++)
                text[i] = paddingChar;
        }

        public static void FillCharArrayWithZeros(ref char[] text, int index)
        {
            for (int i = index; i < text.Length; i++)
                text[i] = '\0';
        }

        private static void Terminate(char[] buffer, int index)
        {
            if (index < buffer.Length)
                buffer[index] = '\0';
        }

        #endregion

        #region Memory

        public static void memset(char[] buffer, int value, int count)
        {
            for (int i = 0; i < Math.Min(count, buffer.Length); i++)
                buffer[i] = (char)value;
        }

        public static void memset(byte[] buffer, int value, int count)
        {
            for (int i = 0; i < Math.Min(count, buffer.Length); i++)
                buffer[i] = (byte)value;
        }

        public static void memset(Array buffer, int value, int count)
        {
            if (buffer is char[])
                memset((char[])buffer, value, count);
            else if (buffer is byte[])
                memset((byte[])buffer, value, count);
            else
                Array.Clear(buffer, 0, Math.Min(count, buffer.Length));
        }

        public static void memcpy(char[] destination, char[] source, int count)
        {
            Array.Copy(source, destination, Math.Min(count, Math.Min(source.Length, destination.Length)));
        }

        public static void memcpy(char[] destination, string source, int count)
        {
            memcpy(destination, source.ToCharArray(), count);
        }

        /// <summary>
        /// Reads the bits of the 32-bit value as an IEEE float.
        /// </summary>
        public static void memcpy(out float destination, long source, int count)
        {
            destination = BitConverter.ToSingle(BitConverter.GetBytes((int)source), 0);
        }

        /// <summary>
        /// Reads the bits of the float as a 32-bit value.
        /// </summary>
        public static void memcpy(out int destination, float source, int count)
        {
            destination = BitConverter.ToInt32(BitConverter.GetBytes(source), 0);
        }

        public static void memcpy(byte[] destination, byte[] source)
        {
            Array.Copy(source, destination, Math.Min(source.Length, destination.Length));
        }

        /// <summary>
        /// Puts the bytes read from a file into the char buffer, one byte per character.
        /// </summary>
        public static void memcpy(char[] destination, byte[] source)
        {
            for (int i = 0; i < Math.Min(source.Length, destination.Length); i++)
                destination[i] = (char)source[i];
        }

        /// <summary>
        /// Copies the fields of a record into a record of another layout, field by field in
        /// declared order, as the bytes of the one would be read as the other.
        /// </summary>
        public static void memmove(object destination, object source, int count)
        {
            byte[] bytes = new byte[count];
            int offset = 0;
            foreach (System.Reflection.FieldInfo field in source.GetType().GetFields())
                offset += PutField(bytes, offset, field.GetValue(source));
            offset = 0;
            foreach (System.Reflection.FieldInfo field in destination.GetType().GetFields())
                offset += TakeField(bytes, offset, field, destination);
        }

        private static int PutField(byte[] bytes, int offset, object value)
        {
            byte[] data = value is byte ? new[] { (byte)value } : value is ushort ? BitConverter.GetBytes((ushort)value)
                : value is short ? BitConverter.GetBytes((short)value) : value is int ? BitConverter.GetBytes((int)value)
                : value is uint ? BitConverter.GetBytes((uint)value) : value is byte[] ? (byte[])value : new byte[0];
            Array.Copy(data, 0, bytes, offset, Math.Max(0, Math.Min(data.Length, bytes.Length - offset)));
            return data.Length;
        }

        private static int TakeField(byte[] bytes, int offset, System.Reflection.FieldInfo field, object destination)
        {
            Type type = field.FieldType;
            int size = type == typeof(byte) ? 1 : type == typeof(ushort) || type == typeof(short) ? 2 : type == typeof(int) || type == typeof(uint) ? 4 : 0;
            if (size == 0 || offset + size > bytes.Length)
                return size;
            object value = type == typeof(byte) ? (object)bytes[offset] : type == typeof(ushort) ? (object)BitConverter.ToUInt16(bytes, offset)
                : type == typeof(short) ? (object)BitConverter.ToInt16(bytes, offset) : type == typeof(int) ? (object)BitConverter.ToInt32(bytes, offset)
                : (object)BitConverter.ToUInt32(bytes, offset);
            field.SetValue(destination, value);
            return size;
        }

        /// <summary>
        /// Copies count bytes of the value's memory (little endian) into the buffer.
        /// </summary>
        public static void memmove(byte[] destination, int source, int count)
        {
            Array.Copy(BitConverter.GetBytes(source), destination, Math.Min(count, 4));
        }

        public static void memmove(byte[] destination, int destinationIndex, char[] source, int sourceIndex, int count)
        {
            for (int i = 0; i < count && sourceIndex + i < source.Length; i++)
                destination[destinationIndex + i] = (byte)source[sourceIndex + i];
        }

        public static void memmoveNullEnded(byte[] destination, int destinationIndex, char[] source, int sourceIndex, int count)
        {
            for (int i = 0; i < count && destinationIndex + i < destination.Length; i++)
                destination[destinationIndex + i] = sourceIndex + i < source.Length ? (byte)source[sourceIndex + i] : (byte)0;
        }

        public static void memmove(char[] destination, char[] source, int count)
        {
            memcpy(destination, source, count);
        }

        public static void memmove(byte[] destination, byte[] source, int count)
        {
            Array.Copy(source, destination, Math.Min(count, Math.Min(source.Length, destination.Length)));
        }

        public static void memmove(char[] destination, int destinationIndex, char[] source, int sourceIndex, int count)
        {
            Array.Copy(source, sourceIndex, destination, destinationIndex, count);
        }

        public static void memmove(byte[] destination, int destinationIndex, byte[] source, int sourceIndex, int count)
        {
            Array.Copy(source, sourceIndex, destination, destinationIndex, count);
        }

        /// <summary>
        /// Moves count characters into a field of the destination; where the source ends first, the
        /// rest of the field is filled with '\0'.
        /// </summary>
        public static void memmoveNullEnded(char[] destination, int destinationIndex, char[] source, int sourceIndex, int count)
        {
            for (int i = 0; i < count && destinationIndex + i < destination.Length; i++)
                destination[destinationIndex + i] = sourceIndex + i < source.Length ? source[sourceIndex + i] : '\0';
        }

        #endregion

        #region Encoding conversion

        /// <summary>
        /// Copies the C string, read in the source encoding, into the buffer as text of the
        /// destination encoding.
        /// </summary>
        public static void strcpyWithEncodingConversion(char[] destination, Encoding destinationEncoding, char[] source, Encoding sourceEncoding)
        {
            strcpy(destination, ConvertEncoding(TrimEndNullChar(source), sourceEncoding, destinationEncoding));
        }

        public static void strcpyWithEncodingConversion(char[] destination, int index, Encoding destinationEncoding, char[] source, int offset, Encoding sourceEncoding)
        {
            strcpy(destination, index, ConvertEncoding(TrimEndNullChar(source), sourceEncoding, destinationEncoding).ToCharArray(), offset);
        }

        public static void strncpyWithEncodingConversion(char[] destination, Encoding destinationEncoding, char[] source, Encoding sourceEncoding, int count)
        {
            strncpy(destination, ConvertEncoding(TrimEndNullChar(source), sourceEncoding, destinationEncoding), count);
        }

        public static void strcpyWithEncodingConversion(char[] destination, Encoding destinationEncoding, char[] source, Encoding sourceEncoding, int offset)
        {
            strcpy(destination, 0, ConvertEncoding(new string(source), sourceEncoding, destinationEncoding).ToCharArray(), offset);
        }

        public static void memcpyWithEncodingConversion(char[] destination, Encoding destinationEncoding, char[] source, Encoding sourceEncoding, int count)
        {
            char[] converted = ConvertEncoding(new string(source, 0, Math.Min(count, source.Length)), sourceEncoding, destinationEncoding).ToCharArray();
            memcpy(destination, converted, count);
        }

        /// <summary>
        /// The characters are bytes of the source encoding (one per char); they are decoded and
        /// encoded again as bytes of the destination encoding.
        /// </summary>
        private static string ConvertEncoding(string text, Encoding sourceEncoding, Encoding destinationEncoding)
        {
            if (sourceEncoding == null || destinationEncoding == null || sourceEncoding.Equals(destinationEncoding))
                return text;
            byte[] bytes = new byte[text.Length];
            for (int i = 0; i < text.Length; i++)
                bytes[i] = (byte)text[i];
            byte[] converted = destinationEncoding.GetBytes(sourceEncoding.GetString(bytes));
            char[] result = new char[converted.Length];
            for (int i = 0; i < converted.Length; i++)
                result[i] = (char)converted[i];
            return new string(result);
        }

        #endregion

        #region Formatting

        public static int sprintf(ref char[] buffer, string format, params object[] args)
        {
            string text = Format(format, args);
            if (buffer == null || buffer.Length <= text.Length)
                buffer = new char[text.Length + 1];
            strcpy(buffer, text);
            return text.Length;
        }

        public static int sprintf(char[] buffer, string format, params object[] args)
        {
            string text = Format(format, args);
            strncpy(buffer, text, buffer.Length);
            Terminate(buffer, Math.Min(text.Length, buffer.Length - 1));
            return text.Length;
        }

        public static int fprintf(TextWriter stream, string format, params object[] args)
        {
            string text = Format(format, args);
            stream.Write(text);
            return text.Length;
        }

        /// <summary>
        /// C printf formatting: %[flags][width][.precision][length]type with the types d i u x X
        /// o c s f e g, '*' for width or precision taken from the arguments, and %%.
        /// </summary>
        public static string Format(string format, params object[] args)
        {
            // Some calls of the port pass a .NET composite format ({0}, {1,8}) instead of a C one.
            if (format.IndexOf('%') < 0 && format.IndexOf('{') >= 0)
            {
                object[] values = new object[args.Length];
                for (int n = 0; n < args.Length; n++)
                    values[n] = args[n] is char[] ? TrimEndNullChar((char[])args[n]) : args[n];
                return string.Format(CultureInfo.InvariantCulture, format, values);
            }

            StringBuilder result = new StringBuilder();
            int arg = 0;
            int i = 0;
            while (i < format.Length)
            {
                char c = format[i++];
                if (c != '%')
                {
                    result.Append(c);
                    continue;
                }
                if (i < format.Length && format[i] == '%')
                {
                    result.Append('%');
                    i++;
                    continue;
                }

                bool left = false, zero = false, plus = false, space = false;
                for (; i < format.Length && "-0+ #".IndexOf(format[i]) >= 0; i++)
                {
                    left |= format[i] == '-';
                    zero |= format[i] == '0';
                    plus |= format[i] == '+';
                    space |= format[i] == ' ';
                }
                int width = 0;
                if (i < format.Length && format[i] == '*')
                {
                    width = System.Convert.ToInt32(args[arg++], CultureInfo.InvariantCulture);
                    i++;
                }
                else
                {
                    for (; i < format.Length && char.IsDigit(format[i]); i++)
                        width = width * 10 + (format[i] - '0');
                }
                int precision = -1;
                if (i < format.Length && format[i] == '.')
                {
                    i++;
                    precision = 0;
                    if (i < format.Length && format[i] == '*')
                    {
                        precision = System.Convert.ToInt32(args[arg++], CultureInfo.InvariantCulture);
                        i++;
                    }
                    else
                    {
                        for (; i < format.Length && char.IsDigit(format[i]); i++)
                            precision = precision * 10 + (format[i] - '0');
                    }
                }
                while (i < format.Length && "hlLqjzt".IndexOf(format[i]) >= 0)
                    i++;
                if (i >= format.Length)
                    break;
                char type = format[i++];
                object value = arg < args.Length ? args[arg++] : null;

                string text;
                bool numeric = true;
                switch (type)
                {
                    case 'd':
                    case 'i':
                        text = ToLong(value).ToString(CultureInfo.InvariantCulture);
                        if (precision >= 0)
                            text = PadDigits(text, precision);
                        break;
                    case 'u':
                        text = ((ulong)ToLong(value) & (value is long || value is ulong ? ulong.MaxValue : 0xFFFFFFFFUL)).ToString(CultureInfo.InvariantCulture);
                        break;
                    case 'x':
                    case 'X':
                        text = ((ulong)ToLong(value) & (value is long || value is ulong ? ulong.MaxValue : 0xFFFFFFFFUL)).ToString(type == 'x' ? "x" : "X", CultureInfo.InvariantCulture);
                        if (precision >= 0)
                            text = text.PadLeft(precision, '0');
                        break;
                    case 'o':
                        text = System.Convert.ToString(ToLong(value), 8);
                        break;
                    case 'c':
                        text = value is char ? value.ToString() : ((char)ToLong(value)).ToString();
                        numeric = false;
                        break;
                    case 's':
                        text = value is char[] ? TrimEndNullChar((char[])value) : TrimEndNullChar(value == null ? "(null)" : value.ToString());
                        if (precision >= 0 && text.Length > precision)
                            text = text.Substring(0, precision);
                        numeric = false;
                        break;
                    case 'f':
                    case 'F':
                        text = System.Convert.ToDouble(value, CultureInfo.InvariantCulture).ToString("F" + (precision < 0 ? 6 : precision), CultureInfo.InvariantCulture);
                        break;
                    case 'e':
                    case 'E':
                        text = System.Convert.ToDouble(value, CultureInfo.InvariantCulture).ToString((type == 'e' ? "0." : "0.") + new string('0', precision < 0 ? 6 : precision) + (type == 'e' ? "e+00" : "E+00"), CultureInfo.InvariantCulture);
                        break;
                    case 'g':
                    case 'G':
                        text = System.Convert.ToDouble(value, CultureInfo.InvariantCulture).ToString("G" + (precision < 0 ? 6 : Math.Max(precision, 1)), CultureInfo.InvariantCulture);
                        break;
                    default:
                        text = string.Empty;
                        numeric = false;
                        break;
                }

                if (numeric && !text.StartsWith("-", StringComparison.Ordinal))
                {
                    if (plus)
                        text = "+" + text;
                    else if (space)
                        text = " " + text;
                }
                if (text.Length < width)
                {
                    if (left)
                        text = text.PadRight(width);
                    else if (zero && (numeric || type == 's'))
                    {
                        // As the Microsoft runtime does, a '0' flag pads strings with zeros too.
                        int sign = numeric && text.Length > 0 && "+- ".IndexOf(text[0]) >= 0 ? 1 : 0;
                        text = text.Substring(0, sign) + text.Substring(sign).PadLeft(width - sign, '0');
                    }
                    else
                        text = text.PadLeft(width);
                }
                result.Append(text);
            }
            return result.ToString();
        }

        private static long ToLong(object value)
        {
            if (value == null)
                return 0;
            if (value is char)
                return (char)value;
            if (value is ulong)
                return unchecked((long)(ulong)value);
            if (value is float || value is double || value is decimal)
                return (long)System.Convert.ToDouble(value, CultureInfo.InvariantCulture);
            return System.Convert.ToInt64(value, CultureInfo.InvariantCulture);
        }

        private static string PadDigits(string text, int digits)
        {
            return text.StartsWith("-", StringComparison.Ordinal) ? "-" + text.Substring(1).PadLeft(digits, '0') : text.PadLeft(digits, '0');
        }

        #endregion

        #region Files

        /// <summary>
        /// Opens a text file: "r" to read, "w" to write anew, "a" to append ('t' and 'b' are
        /// ignored); null when it cannot be opened.
        /// </summary>
        public static StreamWriter fopen(string path, string mode)
        {
            try
            {
                return new StreamWriter(path, mode.IndexOf('a') >= 0, Encoding.Default);
            }
            catch (IOException)
            {
                return null;
            }
            catch (UnauthorizedAccessException)
            {
                return null;
            }
        }

        public static int fclose(IDisposable stream)
        {
            if (stream == null)
                return -1;
            stream.Dispose();
            return 0;
        }

        public static int rename(string oldPath, string newPath)
        {
            try
            {
                System.IO.File.Move(TrimEndNullChar(oldPath), TrimEndNullChar(newPath));
                return 0;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        public static int rename(char[] oldPath, string newPath)
        {
            return rename(TrimEndNullChar(oldPath), newPath);
        }

        public static int remove(string path)
        {
            try
            {
                path = TrimEndNullChar(path);
                if (!System.IO.File.Exists(path))
                    return -1;
                System.IO.File.Delete(path);
                return 0;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        public static int remove(char[] path)
        {
            return remove(TrimEndNullChar(path));
        }

        public static int unlink(string path)
        {
            return remove(path);
        }

        public static int unlink(char[] path)
        {
            return remove(path);
        }

        /// <summary>
        /// A name for a temporary file (in the temporary folder).
        /// </summary>
        public static string tmpnam(char[] buffer)
        {
            string name = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".tmp");
            if (buffer != null)
                strcpy(buffer, name);
            return name;
        }

        /// <summary>
        /// Splits a path into drive, folder (with its ending separator), name and extension (with
        /// its dot); a null part is not wanted.
        /// </summary>
        public static void splitPath(string path, char[] drive, char[] dir, char[] name, char[] extension)
        {
            string drivePart, dirPart, namePart, extensionPart;
            SplitPath(TrimEndNullChar(path), out drivePart, out dirPart, out namePart, out extensionPart);
            if (drive != null) strcpy(drive, drivePart);
            if (dir != null) strcpy(dir, dirPart);
            if (name != null) strcpy(name, namePart);
            if (extension != null) strcpy(extension, extensionPart);
        }

        public static void splitPath(char[] path, char[] drive, char[] dir, char[] name, char[] extension)
        {
            splitPath(TrimEndNullChar(path), drive, dir, name, extension);
        }

        /// <summary>
        /// C _splitpath with only the drive and the folder wanted (the name and extension
        /// arguments are the null pointers 0).
        /// </summary>
        public static void _splitpath(string path, ref char[] drive, ref char[] dir, int name, int extension)
        {
            splitPath(path, drive, dir, null, null);
        }

        private static void SplitPath(string path, out string drive, out string dir, out string name, out string extension)
        {
            drive = path.Length >= 2 && path[1] == ':' ? path.Substring(0, 2) : string.Empty;
            string rest = path.Substring(drive.Length);
            int slash = rest.LastIndexOfAny(new[] { '\\', '/' });
            dir = rest.Substring(0, slash + 1);
            string file = rest.Substring(slash + 1);
            int dot = file.LastIndexOf('.');
            name = dot < 0 ? file : file.Substring(0, dot);
            extension = dot < 0 ? string.Empty : file.Substring(dot);
        }

        #endregion
    }
}
