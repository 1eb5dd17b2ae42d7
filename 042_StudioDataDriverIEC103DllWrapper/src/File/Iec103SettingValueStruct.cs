/*
 * Declares plain field containers for the parts of an IEC 103 setting value, each disposable
 * through the same pattern: the public Dispose calls the virtual Dispose(bool) with true and then
 * suppresses finalization. Iec103SettingValueStruct holds one reference to each part container
 * next to orgValue, ro and type. It has no constructor, so every part starts null until a caller
 * assigns it. Only the ip-address and text parts allocate storage at construction, and only they
 * clear it when disposed; the other parts' Dispose(bool) bodies are empty.
 */
using System;
using System.Runtime.InteropServices;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.IEC103DllWrapper.File
{
    public class Iec103SettingValueStruct_MPDate : IDisposable
    {
        public int day;

        public int month;

        public int year;

        /// <summary>
        /// The MarshalAs U1 attribute describes the flag as a one-byte boolean for interop; in
        /// ordinary managed calls it changes nothing. The empty body means day, month and year stay
        /// readable after Dispose.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            // Stops a finalizer from running after explicit disposal; no class in this file
            // declares one, so this only matters for a derived class that adds a finalizer.
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_MPTime : IDisposable
    {
        public int minute;

        public int hour;

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_MPIpAddr : IDisposable
    {
        public Byte[] fields;

        public Iec103SettingValueStruct_MPIpAddr()
        {
            // Always four bytes at construction; nothing here checks the length if a caller
            // replaces the array.
            fields = new Byte[4];
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // After disposal fields is null, so indexing it, for example fields[0], throws
                // NullReferenceException; calling Dispose again just assigns null again.
                fields = null;
            }
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_DPAnalog : IDisposable
    {
        public Iec103Bool_t canBlock;

        public Iec103Bool_t blocked;

        public double dMin;

        public double dMax;

        public double dInc;

        public int prec;

        public double dValue;

        /// <summary>
        /// Unlike the text buffer in the text part, unit is not allocated here and stays null until
        /// a caller assigns it.
        /// </summary>
        public char[] unit;

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_DPSelectionTab : IDisposable
    {
        public int currIndex;

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_DPConfigTab : IDisposable
    {
        public int currIndex;

        public int noValueIndex;

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_DPLogic : IDisposable
    {
        public int termMaxCnt;

        /// <summary>
        /// termCnt and termMaxCnt are plain ints; nothing in this class ties either one to
        /// termTab's length, and termTab starts null.
        /// </summary>
        public int termCnt;

        public DPLogicTerm[] termTab;

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_DPLogicOred : IDisposable
    {
        public int termMaxCnt;

        public int termCnt;

        /// <summary>
        /// As in the other logic parts, termTab starts null and its length is not checked against
        /// termCnt or termMaxCnt.
        /// </summary>
        public int[] termTab;

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_DPLogicDNP : IDisposable
    {
        public int termMaxCnt;

        public int termCnt;

        public DPLogicDNPTerm[] termTab;

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Has no fields, so disposing it has no effect.
    /// </summary>
    public class Iec103SettingValueStruct_DPReset : IDisposable
    {
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_DPBitStream : IDisposable
    {
        /// <summary>
        /// bitCnt is not checked against the length of bits, which starts null.
        /// </summary>
        public int bitCnt;

        public DPBitStreamItem[] bits;

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct_DPText : IDisposable
    {
        public char[] text;

        public Iec103SettingValueStruct_DPText()
        {
            // A fresh 256-character buffer per instance; writing at index 256 or beyond throws
            // IndexOutOfRangeException.
            text = new Char[256];
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                // After disposal text is null, so reading it throws NullReferenceException;
                // repeated Dispose calls are harmless.
                text = null;
            }
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
    public class Iec103SettingValueStruct : IDisposable
    {
        public int orgValue;

        public Iec103Bool_t ro;

        public Iec103Value_t type;

        public Iec103SettingValueStruct_MPDate mpDate;

        public Iec103SettingValueStruct_MPTime mpTime;

        public Iec103SettingValueStruct_MPIpAddr mpIPAddr;

        public Iec103SettingValueStruct_DPAnalog dpAnalog;

        public Iec103SettingValueStruct_DPSelectionTab dpSelectionTab;

        public Iec103SettingValueStruct_DPConfigTab dpConfigTab;

        public Iec103SettingValueStruct_DPLogic dpLogic;

        public Iec103SettingValueStruct_DPLogicOred dpLogicOred;

        public Iec103SettingValueStruct_DPLogicDNP dpLogicDnp;

        public Iec103SettingValueStruct_DPReset dpReset;

        public Iec103SettingValueStruct_DPBitStream dpBitStream;

        public Iec103SettingValueStruct_DPText dpText;

        /// <summary>
        /// Drops the references to all twelve part objects without calling their own Dispose
        /// methods, so the ip-address and text arrays stay allocated while any other code still
        /// holds those part objects.
        /// </summary>
        private void ReleaseMembers()
        {
            mpDate = null;
            mpTime = null;
            mpIPAddr = null;
            dpAnalog = null;
            dpSelectionTab = null;
            dpConfigTab = null;
            dpLogic = null;
            dpLogicOred = null;
            dpLogicDnp = null;
            dpReset = null;
            dpBitStream = null;
            dpText = null;
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Only the disposing path releases the members; a false argument, which nothing in
            // this file passes, leaves every part reference set.
            if (disposing)
            {
                ReleaseMembers();
            }
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
}
