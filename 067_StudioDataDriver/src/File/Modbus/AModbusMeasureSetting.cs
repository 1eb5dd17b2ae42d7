/*
 * Exposes one native Modbus measurement cell as a read-only ISetting. The instance owns the cell
 * pointer given to its constructor and frees it with Module1.delete on either dispose path. Every
 * read of Value asks the bridge to format the cell's current contents as text, and
 * ValuePresentation, MinValue and MaxValue all return that same freshly read text. The setters
 * accept input but discard it, and most other ISetting members return fixed values.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.ExceptionServices;
using System.Diagnostics;
using System.Collections.ObjectModel;
using Studio.Data.Library;
using Studio.Data.Driver.Modbus;
using Studio.Logger;

namespace Studio.Data.Driver.File.Modbus
{
    [Serializable]
    public class AModbusMeasureSetting : ASettingElement, ISetting
    {
        #region Members
        /// <summary>
        /// Native cell owned by this setting and set to null after it is freed. Address and Row
        /// both read its SCADA_ID field.
        /// </summary>
        private unsafe global::ModbusMeasureCell* m_pCellValue;
        private List<String> m_pList;
        /// <summary>
        /// Text from the last UpdateActualValue call; it is null if the bridge call threw.
        /// </summary>
        private string m_pCellFormatedValue;
        /// <summary>
        /// Snapshot taken by ResetInitialValue; it is null until that method is first called.
        /// </summary>
        private string m_InitialValue;
        #endregion
        #region Methods
        unsafe protected global::ModbusMeasureCell* MeasureCell
        {
            get
            {
                return this.m_pCellValue;
            }
        }
        /// <summary>
        /// Returns -2 when no cell is held, while Row returns -1 in the same case, so the two
        /// differ only when the cell is missing.
        /// </summary>
        unsafe public int Address
        {
            get
            {
                if (null == this.MeasureCell)
                {
                    return -2;
                }
                return this.MeasureCell->SCADA_ID;
            }
        }
        /// <summary>
        /// The assert works only in debug builds, so a null cell can still be stored, and the
        /// members that read it check for null. If setting GenericId throws, the base is disposed
        /// before the exception propagates.
        /// </summary>
        unsafe public AModbusMeasureSetting(int iGenericId, global::ModbusMeasureCell* pCellValue)
		{
			this.m_pCellValue = pCellValue;
			this.m_pList = null;
			this.m_pCellFormatedValue = String.Empty;
			Boolean bInitialized = false;
			try
			{
				Debug.Assert(null != this.m_pCellValue, "m_pCellValue member is null.");
				this.GenericId = iGenericId;
				bInitialized = true;
			}
			finally
			{
				if (!bInitialized)
				{
					base.Dispose(true);
				}
			}
		}
		private void ReleaseManagedResources()
		{
            this.ReleaseUnmanagedResources();
        }

        /// <summary>
        /// Frees the native cell and clears the pointer, so later Value reads return empty through
        /// the null check in UpdateActualValue.
        /// </summary>
        unsafe private void ReleaseUnmanagedResources()
        {
            global::Module1.delete((void*)this.MeasureCell);
            this.m_pCellValue = null;
        }
        #endregion

        #region Properties

        public virtual ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.DT_Modbus_Measure;
            }
        }
        /// <summary>
        /// Returns empty when no cell is held, because UpdateActualValue gives -4. If the bridge
        /// call throws, the code is still 0 and the stored text is null, so null is returned.
        /// </summary>
        public virtual string Value
        {
            get
            {
                if (0 != this.UpdateActualValue())
                {
                    return String.Empty;
                }
                return this.m_pCellFormatedValue;
            }
            set
            {

            }
        }
        public virtual String InitialValue
        {
            get
            {
                return m_InitialValue;
            }
        }

        /// <summary>
        /// Reading Value here triggers a fresh bridge read, so the snapshot is the cell's value at
        /// the moment of this call.
        /// </summary>
        public virtual void ResetInitialValue()
        {
            this.m_InitialValue = this.Value;
        }

        public virtual String ValuePresentation
        {
            get
            {
                return this.Value;
            }
        }
        public virtual String MaxValue
        {
            get
            {
                return this.Value;
            }
        }
        public virtual String MinValue
        {
            get
            {
                return this.Value;
            }
        }
        public virtual String StepSize
        {
            get
            {
                return String.Empty;
            }
            set
            {

            }
        }
        public override bool Visible
        {
            get
            {
                return true;
            }
        }
        public override bool Enabled
        {
            get
            {
                return true;
            }
        }
        public virtual bool EnabledFPC
        {
            get { return Enabled; }
        }
        public virtual bool Modified
        {
            get
            {
                return false;
            }

        }

        public virtual string DefaultValue
        {
            get
            {
                return String.Empty;
            }
            set
            {

            }
        }
        /// <summary>
        /// Always returns an empty list. The same backing list is reused and cleared on each call,
        /// and every wrapper returned earlier is a view of that list.
        /// </summary>
        public virtual ReadOnlyCollection<string> IndexStrings
        {
            get
            {
                DateTime date;
                date = DateTime.Now;
                Debug.Write(date.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusMeasureSetting::IndexStrings::get()...");
                Debug.Indent();
                List<string> pList = this.m_pList;
                if (null == pList)
                {
                    this.m_pList = new List<string>();
                }
                else
                {
                    pList.Clear();
                }
                Debug.Unindent();
                date = DateTime.Now;
                Debug.Write(date.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusMeasureSetting::IndexStrings::get" + "() end.");
                Debug.Flush();
                return this.m_pList.AsReadOnly();
            }
        }
        public virtual String Unit
        {
            get
            {
                return String.Empty;
            }
        }
        public override bool IsGroup { get { return false; } }
        unsafe public virtual int Row
        {
            get
            {
                Debug.Assert(null != this.m_pCellValue, "this->m_pCellValue is null.");
                global::ModbusMeasureCell* pCellValue = this.m_pCellValue;
                if (null == pCellValue)
                {
                    Debug.WriteLine("this->m_pCellValue is null.");
                    return -1;
                }
                return pCellValue->SCADA_ID;
            }
        }

        /// <summary>
        /// Column mirrors Row, so both give the cell's SCADA_ID, or -1 when no cell is held.
        /// </summary>
        public virtual int Column { get { return this.Row; } }
        public virtual bool CapeExportable { get { return false; } }
        /// <summary>
        /// GenericId rendered as decimal text.
        /// </summary>
        public virtual string GUID { get { return this.GenericId.ToString(); } }
        public virtual string CapeType { get { return string.Empty; } }
        public virtual ReadOnlyCollection<ISetting> DependentSettings { get { return new ReadOnlyCollection<ISetting>(new List<ISetting>()); } }
        public override string Name
        {
            set
            {
            }
        }


        #endregion
        #region Private methods
        /// <summary>
        /// Returns -4 when no cell is held, and otherwise 0 even when the conversion threw. The
        /// text is copied from the null-terminated 8-bit string the bridge returns.
        /// </summary>
        unsafe private Int32 UpdateActualValue()
        {
            if (null == this.m_pCellValue)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusMeasureSetting::UpdateActualValue(): " + "Input parameter is null.");
                return -4;
            }
            String pdstrCellValue = null;
            try
            {
                pdstrCellValue = new string(AModbusDll.ModbusGetMeasureCellValueAsString(this.m_pCellValue));
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusMeasureSetting::UpdateActualValue(): " + exc.Message);
            }
            this.m_pCellFormatedValue = pdstrCellValue;
            return 0;
        }
        #endregion
        #region IDisposable members

        /// <summary>
        /// Both paths end up freeing the native cell, because the managed release only calls the
        /// unmanaged one; base disposal runs in finally either way.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                try
                {
                    this.ReleaseManagedResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    this.ReleaseUnmanagedResources();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }


        #endregion
    }
}
