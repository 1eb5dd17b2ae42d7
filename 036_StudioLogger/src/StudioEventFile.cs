/*
 * Event files are written as an ASCII text header followed by packed binary event records.
 * Appending first makes sure the folders and the header exist, and then calls the native
 * UnsecureFile on the path. Next it serializes every event into memory and writes them to the end
 * of the file in one call. SecureFile is called in a finally block, so it runs whether the write
 * succeeds or throws.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.IO;

namespace Studio.Logger
{
    /// <summary>
    /// Class for writing alert evenets as files
    /// </summary>
    public class StudioEventFile
    {
        #region DLL wrapper

        /// <summary>
        /// Both native entry points take the path marshalled as an ANSI BSTR. Their bool results
        /// are not checked by the callers.
        /// </summary>
        [DllImport("Framework.SecureFile.dll", EntryPoint = "SecureFile")]
        private static extern bool SecureFile([MarshalAs(UnmanagedType.AnsiBStr)]string filePath);

        [DllImport("Framework.SecureFile.dll", EntryPoint = "UnsecureFile")]
        private static extern bool UnsecureFile([MarshalAs(UnmanagedType.AnsiBStr)]string filePath);

        #endregion DLL wrapper

        #region Construction and destruction

        /// <summary>
        /// Hide constructor
        /// </summary>
        private StudioEventFile()
        {
        }

        #endregion Construction and destruction

        #region Interface

        /// <summary>
        /// Appends the event.
        /// </summary>
        /// <param name="eventFilePath">The event file path.</param>
        /// <param name="eventToAppend">The event to append.</param>
        public static void AppendEvent(string eventFilePath, StudioEvent eventToAppend)
        {
            // A single event goes through the same batch path as an array of one.
            AppendEvents(eventFilePath, new StudioEvent[] { eventToAppend });
        }

        /// <summary>
        /// Appends the events.
        /// </summary>
        /// <param name="eventFilePath">The event file path.</param>
        /// <param name="events">The events.</param>
        public static void AppendEvents(string eventFilePath, StudioEvent[] events)
        {
            // The file and its header must exist before UnsecureFile and the append, which opens
            // the file in append mode.
            CreateEventFileIfNeeded(eventFilePath);

            try
            {
                UnsecureFile(eventFilePath);

                // Buffering all records first means the file gets one Write call for the whole
                // batch.
                using (MemoryStream buffer = new MemoryStream())
                {
                    foreach (StudioEvent item in events)
                    {
                        WriteEventToStream(buffer, item);
                    }

                    using (FileStream fs = File.Open(eventFilePath, FileMode.Append, FileAccess.Write))
                    {
                        // GetBuffer can be longer than the data written, so buffer.Length bounds
                        // the write.
                        fs.Write(buffer.GetBuffer(), 0, (int)buffer.Length);
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                SecureFile(eventFilePath);
            }
        }

        #endregion Interface

        #region Internals

        private static void CreateContainingFolderIfNeeded(string filepath)
        {
            string containingFolder = Path.GetDirectoryName(filepath);
            if (!String.IsNullOrEmpty(containingFolder) && !Directory.Exists(containingFolder))
            {
                // The recursion receives the containing folder and works on its parent, so
                // ancestors are handled before this folder is created.
                CreateContainingFolderIfNeeded(Path.GetDirectoryName(filepath));
                Directory.CreateDirectory(containingFolder);
            }
        }

        private static void CreateEventFileIfNeeded(string filepath)
        {
            CreateContainingFolderIfNeeded(filepath);

            // The header is written only when the file is new, so later appends add records after
            // the existing content.
            if (!File.Exists(filepath))
            {
                try
                {
                    using (FileStream fs = File.Open(filepath, FileMode.Create, FileAccess.Write))
                    {
                        // line 1
                        AddText(fs, "APP: Courier\r\n");
                        // line 2
                        AddText(fs, "TYPE: EventList\r\n");
                        // line 3
                        AddText(fs, "FORMAT: 1.0\r\n");
                        // line 4
                        AddText(fs, "NEXTEXTENDED: 000000\r\n");
                        // line 5 is blank
                        AddText(fs, "\r\n");
                        // line 6
                        AddText(fs, "description\r\n");
                        // write the end of file character
                        fs.WriteByte(0x1A);
                    }
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Record layout: command byte 0, two length bytes, archived byte, four attribute bytes,
        /// then the sections counted by StudioEvent.Size. For example, a 7-byte timestamp written
        /// with type 60 takes 1+1+7 = 9 bytes, matching Size's 2 + Timestamp.Length.
        /// </summary>
        private static void WriteEventToStream(Stream stream, StudioEvent studioEvent)
        {
            // Event command number
            stream.WriteByte(0x00);

            // Event data length
            byte[] dataLength = BitConverter.GetBytes(studioEvent.Size);
            // Only the first two bytes of the 4-byte UInt32 are written, in the machine's byte
            // order.
            stream.Write(dataLength, 0, 2);

            // Event data archived
            stream.WriteByte(0x00);

            // Event additional data (obsolete)
            byte[] attributes = BitConverter.GetBytes(0x00UL);
            // GetBytes of a ulong gives 8 zero bytes, and 4 of them are written.
            stream.Write(attributes, 0, 4);

            // Event timestamp
            WriteParameter(stream, 60, studioEvent.Timestamp);

            // Concentrator
            stream.WriteByte(0x00);
            // The zero byte and the empty length-prefixed string fill the two single-byte slots
            // that Size counts as DevID label and Concentrator.
            WriteStringAndLength(stream, String.Empty);

            // 1-Wire Address
            stream.WriteByte((byte)studioEvent.Address.Length);
            // The address is prefixed by its own length; it is one zero byte by default.
            stream.Write(studioEvent.Address, 0, studioEvent.Address.Length);

            // Plant reference
            WriteStringAndLength(stream, studioEvent.PlantReference);

            // System description
            WriteStringAndLength(stream, studioEvent.SystemDescription);

            // Model number
            WriteStringAndLength(stream, studioEvent.ModelNumber);

            // Row and column
            stream.WriteByte(studioEvent.Row);
            // Row and column each take one byte with no prefix.
            stream.WriteByte(studioEvent.Column);

            // Text for dataset cell
            WriteStringAndLength(stream, studioEvent.EventText);

            // Value of the dataset cell
            WriteParameter(stream, studioEvent.CellValueDataType, studioEvent.CellValue);

            // Type of data in dataset field
            WriteStringAndLength(stream, string.Empty);
        }


        private static void AddText(Stream fs, string value)
        {
            // ASCII encoding yields one byte per char, replacing non-ASCII chars with '?', so the
            // byte count equals value.Length.
            byte[] info = new ASCIIEncoding().GetBytes(value);
            fs.Write(info, 0, info.Length);
        }

        private static void WriteStringAndLength(Stream fs, string value)
        {
            // The length prefix is value.Length cast to a byte, so a 300-char string gets a prefix
            // of 44.
            fs.WriteByte((byte)value.Length);
            byte[] info = new ASCIIEncoding().GetBytes(value);
            fs.Write(info, 0, info.Length);
        }

        private static void WriteParameter(Stream fs, byte dataType, byte[] data)
        {
            // Each parameter is written as type byte, one-byte length, and the data; the length is
            // cast to byte the same way.
            fs.WriteByte(dataType);
            fs.WriteByte((byte)data.Length);
            fs.Write(data, 0, data.Length);
        }
        #endregion Internals
    }
}
