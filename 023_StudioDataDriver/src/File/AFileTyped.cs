/*
 * Adds a type, model, issue, language and numeric model ID to file I/O, together with checks a
 * caller can run against a DataDevice. In this class every instance check accepts any device.
 * IsModelMatch forwards to the virtual CheckModelMatch, so one override changes both, while the
 * static CheckModelMatch rejects every device. The five properties are plain stored values hidden
 * from property browsers, and Dispose only forwards to the base chain.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver.File;
using Studio.Data.Driver.Command;

//==============================================================================
// Studio.Data.Driver.File namespace
//==============================================================================
namespace Studio.Data.Driver.File
{
    //==============================================================================
    // AFileTyped
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:AFileTyped"/> class implements the file of
    ///		typed content.
    /// </summary>
    //==============================================================================
    public abstract class AFileTyped : AFileIO
    {
        /// <summary>
        /// Public, static and not readonly, so any change is seen everywhere;
        /// DataDeviceCommandControlBase uses it as the starting value and floor for its own
        /// ModelID.
        /// </summary>
        public static int MODEL_ID_VALUE = 0;

        /// <summary>
        /// All four strings stay null until set; nothing here validates them.
        /// </summary>
        private string m_strType;
        private string m_strModel;
        private string m_strIssue;
        private string m_strLanguage;
        /// <summary>
        /// Unlike DataDeviceCommandControlBase.ModelID, this setter stores any value, including
        /// ones below MODEL_ID_VALUE, and the field starts at 0.
        /// </summary>
        private int m_ModelID;

        #region Type getter/setter (invisible for properties browsing)
        /// <summary>
        /// Browsable(false) keeps each of these properties out of a PropertyGrid while leaving it
        /// usable from code.
        /// </summary>
        [Browsable(false)]
        public string Type
        {
            set
            {
                m_strType = value;
            }
            get
            {
                return m_strType;
            }
        }
        #endregion

        #region Model getter/setter (invisible for properties browsing)
        [Browsable(false)]
        public string Model
        {
            set
            {
                m_strModel = value;
            }
            get
            {
                return m_strModel;
            }
        }
        #endregion

        #region Issue getter/setter (invisible for properties browsing)
        [Browsable(false)]
        public string Issue
        {
            set
            {
                m_strIssue = value;
            }
            get
            {
                return m_strIssue;
            }
        }
        #endregion

        #region Language getter/setter (invisible for properties browsing)
        [Browsable(false)]
        public string Language
        {
            set 
            {
                m_strLanguage = value;
            }
            get
            {
                return m_strLanguage;
            }
        }
        #endregion

        #region ModelID getter/setter (invisible for properties browsing)
        [Browsable(false)]
        public int ModelID
        {
            set
            {
                m_ModelID = value;
            }
            get
            {
                return m_ModelID;
            }
        }
        #endregion


        //-------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public virtual bool CheckModelMatch(DataDevice device)
        {
            // The base result accepts every device without looking at it.
            return true;
        }
        //-------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public static bool CheckModelMatch(DataDevice device, String fileName, String filePath)
        {
            // Ignores its arguments and returns false for every input; it does not call the
            // instance overload.
            return false;
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public virtual bool IsTypeMatch(DataDevice device)
        {
            // Like IsIssueMatch below, the base accepts every device.
            return true;
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public virtual bool IsModelMatch(DataDevice device)
        {
            // In general case, model match to device type and model, but not to specific issues
            return CheckModelMatch(device);
        }
        //--------------------------------------------------------------------------
        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public virtual bool IsIssueMatch(DataDevice device)
        {
            return true;
        }
        //--------------------------------------------------------------------------
        public virtual int SetUILanguage(String cultureName)
        {
            // Returns 0 without using cultureName.
            return 0;
        }
        #region IDisposable Members
        //---------------------------------------------------------------------------
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)]bool disposing)
        {
            // The try block is empty, so both branches just pass the disposing flag on to
            // AFileProgressed.
            if (disposing)
            {
                try
                {
                }
                finally
                {
                    //always execute base.Dispose 
                    base.Dispose(true);
                }
            }
            else
                base.Dispose(false);
        }
        #endregion
    }
}
