/*
 * Converts between the fixed-layout binary records of a DMod file and the in-memory record
 * objects, and looks up entries in the data model's CS object, MP access object, operation object
 * and action tables. Each assignRecOf* method pins the byte buffer, marshals a struct from its
 * first byte and copies the fields into a new C-record. Each write*2byteBuf method goes the other
 * way through a temporary unmanaged block and throws DModGenerationException when the target
 * buffer is shorter than the struct. The getSizeOf* methods report the same marshalled sizes, so
 * callers can cut or allocate record buffers to match. Lookups scan the tables linearly and return
 * "", 0, -1 or null when nothing matches, and the predefined CS object list is indexed so that a
 * position equals a TenAccessObject value.
 */
using System;
using System.Runtime.InteropServices;

namespace CsDMod
{
    public partial class dataModel : dataModelInterface
    {
        /// <summary>
        /// Reads a TRecAckTab from the start of pByteBuf, so the buffer must hold at least
        /// getSizeOf-style Marshal.SizeOf(TRecAckTab) bytes, and copies its address and index into
        /// a new CRecAckMP.
        /// </summary>
        public void assignRecOfAckMPTab(Byte[] pByteBuf, out CRecAckMP RecAckMP)
        {
            CDModFileStructures.TRecAckTab tRecAckTab = new CDModFileStructures.TRecAckTab();
            {
                // Pinning keeps the garbage collector from moving the array while its raw address
                // is handed to PtrToStructure.
                GCHandle handle = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
                object thisObject = Marshal.PtrToStructure(handle.AddrOfPinnedObject(),
                                                            typeof(CDModFileStructures.TRecAckTab));
                // Releasing the pin here is fine because PtrToStructure has already built a
                // separate managed struct from the bytes.
                handle.Free();
                tRecAckTab = (CDModFileStructures.TRecAckTab)thisObject;
            }  
            RecAckMP = new CRecAckMP();
            // The 16-bit fields widen into the record's properties without loss.
            RecAckMP.Adr = tRecAckTab.wAdr;
            RecAckMP.Index = tRecAckTab.wIndex;
        }

        /// <summary>
        /// Builds a TRecAckTab from the record and writes its marshalled bytes to the start of
        /// pByteBuf; bytes past the struct size stay as they were.
        /// </summary>
        public void writeAckMPTab2byteBuf(CRecAckMP RecAckMP, ref Byte[] pByteBuf)
        {
            CDModFileStructures.TRecAckTab tRecAckTab = new CDModFileStructures.TRecAckTab();
            // In an unchecked context the casts keep only the low 16 bits, so an address of 70000
            // would be written as 4464.
            tRecAckTab.wAdr = (UInt16)RecAckMP.Adr;
            tRecAckTab.wIndex = (UInt16)RecAckMP.Index;

            // This is the unmanaged layout size, the same count that the read side and the
            // getSizeOf* methods use.
            int size = Marshal.SizeOf(tRecAckTab);
            IntPtr ptr = Marshal.AllocHGlobal(size);
            Marshal.StructureToPtr(tRecAckTab, ptr, true);

            // The length test comes before the copy, so a short buffer is never partly written; a
            // longer buffer is accepted.
            if (pByteBuf.Length < size)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": TextSelectionTable");
            }

            // Copies the marshalled bytes from the temporary block into the buffer starting at
            // offset 0.
            Marshal.Copy(ptr, pByteBuf, 0, size);
            Marshal.FreeHGlobal(ptr);  
        } // end of public void writeAckMPTab2byteBuf(CRecAckMP RecAckMP, ref Byte[] pByteBuf)

        /// <summary>
        /// allow to update all dependencies at once
        /// </summary>
        public int getSizeOfRecBitList()
        {
            // Marshalled size of one bit-list record, for callers that split or size buffers.
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecBitList));
        }

        /// <summary>
        /// Reads a TRecBitList from the buffer start and carries its index and Kennung byte into a
        /// new CRecBitList.
        /// </summary>
        public void assignRecOfBitList(Byte[] pByteBuf, out CRecBitList RecBitList)
        {
            CDModFileStructures.TRecBitList tRecBitList = new CDModFileStructures.TRecBitList();
            {
                GCHandle handle = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
                object thisObject = Marshal.PtrToStructure(handle.AddrOfPinnedObject(),
                                                            typeof(CDModFileStructures.TRecBitList));
                handle.Free();
                tRecBitList = (CDModFileStructures.TRecBitList)thisObject;
            }  
            RecBitList = new CRecBitList();
            RecBitList.Index = tRecBitList.wIndex;
            RecBitList.Kennung = tRecBitList.byteKennung;
        }

        /// <summary>
        /// Writes the record's index and Kennung as a TRecBitList into the first bytes of pByteBuf.
        /// </summary>
        public void writeBitList2byteBuf(CRecBitList RecBitList, ref Byte[] pByteBuf)
        {
            CDModFileStructures.TRecBitList tRecBitList = new CDModFileStructures.TRecBitList();
            tRecBitList.wIndex = (UInt16)RecBitList.Index;
            // The byte cast keeps only the low 8 bits, so in an unchecked context a Kennung of 300
            // is stored as 44.
            tRecBitList.byteKennung = (byte)RecBitList.Kennung;

            int size = Marshal.SizeOf(tRecBitList);
            IntPtr ptr = Marshal.AllocHGlobal(size);
            Marshal.StructureToPtr(tRecBitList, ptr, true);

            if (pByteBuf.Length < size)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": TextSelectionTable");
            }

            Marshal.Copy(ptr, pByteBuf, 0, size);
            Marshal.FreeHGlobal(ptr);  
        } // end of public void writeBitList2byteBuf(CRecBitList RecBitList, ref Byte[] pByteBuf)

        /// <summary>
        /// allow to update all dependencies at once
        /// </summary>
        public int getSizeOfRecMeasList()
        {
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecMeasList));
        }

        // load %Meas_Liste
        public void assignRecOfMeasList(Byte[] pByteBuf, out CRecMeasList RecMeasList)
        {
            // Only the 16-bit index is taken from the measurement-list record.
            CDModFileStructures.TRecMeasList tRecMeasList = new CDModFileStructures.TRecMeasList();
            {
                GCHandle handle = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
                object thisObject = Marshal.PtrToStructure(handle.AddrOfPinnedObject(),
                                                            typeof(CDModFileStructures.TRecMeasList));
                handle.Free();
                tRecMeasList = (CDModFileStructures.TRecMeasList)thisObject;
            }  
            RecMeasList = new CRecMeasList();
            RecMeasList.Index = tRecMeasList.wIndex;
        } // end of public void assignRecOfMeasList(Byte[] pByteBuf, out CRecMeasList RecMeasList)

        // save %Meas_Liste
        public void writeMeasList2byteBuf(CRecMeasList RecMeasList, ref Byte[] pByteBuf)
        {
            // The index is cut to 16 bits before marshalling, as in the other writers.
            CDModFileStructures.TRecMeasList tRecMeasList = new CDModFileStructures.TRecMeasList();
            tRecMeasList.wIndex = (UInt16)RecMeasList.Index;

            int size = Marshal.SizeOf(tRecMeasList);
            IntPtr ptr = Marshal.AllocHGlobal(size);
            Marshal.StructureToPtr(tRecMeasList, ptr, true);

            if (pByteBuf.Length < size)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": TextSelectionTable");
            }

            Marshal.Copy(ptr, pByteBuf, 0, size);
            Marshal.FreeHGlobal(ptr);  
        } // end of public void writeMeasList2byteBuf(CRecMeasList RecMeasList, ref Byte[] pByteBuf)

        /// <summary>
        /// allow to update all dependencies at once
        /// </summary>
        public int getSizeOfRecWarn()
        {
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecWarnTab));
        }

        /// <summary>
        /// Reads a TRecWarnTab from the buffer start, mapping wAdr to iMPAddr and wIndex to iMPIdx.
        /// </summary>
        public void assignRecOfWarn(Byte[] pByteBuf, out CRecWarn RecWarn)
        {
            CDModFileStructures.TRecWarnTab tRecWarn = new CDModFileStructures.TRecWarnTab();
            int recSize = pByteBuf.Length;
            {
                GCHandle handle = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
                object thisObject = Marshal.PtrToStructure(handle.AddrOfPinnedObject(),
                                                            typeof(CDModFileStructures.TRecWarnTab));
                handle.Free();
                tRecWarn = (CDModFileStructures.TRecWarnTab)thisObject;
            }
            RecWarn = new CRecWarn();
            RecWarn.iMPAddr = tRecWarn.wAdr;
            RecWarn.iMPIdx = tRecWarn.wIndex;
        }

        /// <summary>
        /// Writes iMPAddr and iMPIdx back as the 16-bit wAdr and wIndex of a TRecWarnTab.
        /// </summary>
        public void writeWarn2byteBuf(CRecWarn RecWarn, ref Byte[] pByteBuf)
        {
            CDModFileStructures.TRecWarnTab tRecWarn = new CDModFileStructures.TRecWarnTab();
            tRecWarn.wAdr = (UInt16)RecWarn.iMPAddr;
            tRecWarn.wIndex = (UInt16)RecWarn.iMPIdx;

            int size = Marshal.SizeOf(tRecWarn);
            IntPtr ptr = Marshal.AllocHGlobal(size);
            Marshal.StructureToPtr(tRecWarn, ptr, true);

            if (pByteBuf.Length < size)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": TextSelectionTable");
            }
            Marshal.Copy(ptr, pByteBuf, 0, size);
            Marshal.FreeHGlobal(ptr);
        }


        // ------ MMI-Text -------
        // allow to update all dependencies at once
        public int getSizeOfRecMMIText()
        {
            // Only the size of the MMI text record is offered here; no reader or writer for it is
            // in this part of the class.
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecMMIText));
        }

        public int getSizeOfRecModbusAddr()
        {
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecModbusAddr));
        }

        /// <summary>
        /// Reads a TRecModbusAddr from the buffer start and copies the Modbus address and record
        /// number into a new CRecModbusAddr.
        /// </summary>
        public void assignRecOfModbusAddr(Byte[] pByteBuf, out CRecModbusAddr RecModbusAddr)
        {
            CDModFileStructures.TRecModbusAddr tRecModbusAddr = new CDModFileStructures.TRecModbusAddr();
            int recSize = pByteBuf.Length;
            {
                GCHandle handle = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
                object thisObject = Marshal.PtrToStructure(handle.AddrOfPinnedObject(),
                                                            typeof(CDModFileStructures.TRecModbusAddr));
                handle.Free();
                tRecModbusAddr = (CDModFileStructures.TRecModbusAddr)thisObject;
            }
            RecModbusAddr = new CRecModbusAddr();
            RecModbusAddr.ModbusAddr = tRecModbusAddr.ModbusAddr;
            RecModbusAddr.recNr = tRecModbusAddr.recNr;
        }

        /// <summary>
        /// Writes the Modbus address and record number, each cut to 16 bits, into the first bytes
        /// of pByteBuf.
        /// </summary>
        public void writeModbusAddr2byteBuf(CRecModbusAddr RecModbusAddr, ref Byte[] pByteBuf)
        {
            CDModFileStructures.TRecModbusAddr tRecModbusAddr = new CDModFileStructures.TRecModbusAddr();
            tRecModbusAddr.ModbusAddr = (UInt16)RecModbusAddr.ModbusAddr;
            tRecModbusAddr.recNr = (UInt16)RecModbusAddr.recNr;

            int size = Marshal.SizeOf(tRecModbusAddr);
            IntPtr ptr = Marshal.AllocHGlobal(size);
            Marshal.StructureToPtr(tRecModbusAddr, ptr, true);

            if (pByteBuf.Length < size)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": TextSelectionTable");
            }

            Marshal.Copy(ptr, pByteBuf, 0, size);
            Marshal.FreeHGlobal(ptr);
        }
        // ---- end of MMI-Text -----

        public string strDModFNameLoaded
        {
            get { return m_strDModFNameAccordingHeader; }
        }

        public bool IsDataModelLoaded
        {
            get { return m_bIsDataModelLoaded; }
        }

        public string strDModVersion
        {
            get { return m_szDModVersion; }
        }

        public int iDModVersion
        {
            get
            {
                // A null or empty version text counts as 0; otherwise the text is parsed, so "105"
                // gives 105 and non-numeric text makes Convert.ToInt32 throw a FormatException.
                if (String.IsNullOrEmpty(m_szDModVersion))
                    return 0;
                else
                    return Convert.ToInt32(m_szDModVersion);
            }
        }

        public long lDModFileSize
        {
            get { return m_DModFileSize; }
        }


        // ------ CS Objects -------
        // allow to update all dependencies at once
        public int getSizeOfRecCSObject()
        {
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecCSObject));
        }

        /// <summary>
        /// Finds the name of the first CS object whose ObjID equals _iObjID; returns "" when the
        /// table is null, empty or has no match.
        /// </summary>
        public string getCSObjectName(int _iObjID) // '_iObjID' is not the TRec position
        {
            String szCSObject = "";
            int iObjIdx = 0;

            if (this.m_CSObjectsTab == null)
                return "";
            else
            {
                if (this.m_CSObjectsTab.Length == 0)
                    return "";
                else
                {
                    // ID 0 is answered with CSO_strNotAssigned before any search, even if a table
                    // entry carries ID 0.
                    if (_iObjID == 0)           // CSO not assigned - still allowed
                        return CSO_strNotAssigned;

                    // The loop ends at the first match or the table end; a matching entry with an
                    // empty ObjectName does not stop the search, so a later entry with the same ID
                    // can supply the name.
                    do
                    {
                        if (this.m_CSObjectsTab[iObjIdx].ObjID == _iObjID)
                            szCSObject = this.m_CSObjectsTab[iObjIdx].ObjectName;

                        iObjIdx++;      // search next
                    }
                    while ((iObjIdx < this.m_CSObjectsTab.Length) && (szCSObject == ""));

                    return szCSObject;
                } // end of if (this.m_CSObjectsTab.Length == 0)

            } // end of if(this.m_CSObjectsTab == null)
        } // end of public string getCSObjectName(int _iObjID)


        /// <summary>
        /// Returns the ObjID of the first CS object with exactly this name, or 0 when the table is
        /// null, empty or has no match.
        /// </summary>
        public int getCSObjectID(string _strObjectName)
        {

            int iRecIdx = 0;
            int iObjID = 0;

            if (this.m_CSObjectsTab == null)
                return 0;
            else
            {
                if (this.m_CSObjectsTab.Length == 0)
                    return 0;
                else
                {
                    // The search only stops on a non-zero ID, so 0 means both "not found" and
                    // "found an entry whose ID is 0".
                    do
                    {
                        if (this.m_CSObjectsTab[iRecIdx].ObjectName == _strObjectName)
                            iObjID = this.m_CSObjectsTab[iRecIdx].ObjID;

                        iRecIdx++;      // search next
                    }
                    while ((iRecIdx < this.m_CSObjectsTab.Length) && (iObjID == 0));

                    return iObjID;
                } // end of if (this.m_CSObjectsTab.Length == 0)

            } // end of if(this.m_CSObjectsTab == null)
        } // end of public int getCSObjectID(string _strObjectName)


        public int getNumberOfCSObjects()
        {
            if (this.m_CSObjectsTab == null)
            {
                return 0;
            }
            else
            {
                return m_CSObjectsTab.Length;
            }
        }


        /// <summary>
        /// Sets the access object of the MP entry at _iMPIdx from an object name; a null or empty
        /// table or an index outside 0..Length-1 makes the call do nothing.
        /// </summary>
        public void setCspObjectMP(int _iMPIdx, string _strObj)
        {
            if (this.m_CSMPObjectTab == null)
            {
                return;
            }

            if (this.m_CSMPObjectTab.Length == 0)
            {
                return;
            }

            if ((_iMPIdx < 0) ||
                (_iMPIdx >= this.m_CSMPObjectTab.Length))
            {
                return;
            }

            // Unknown names come back from getEnumAccessObject as eeCSO_NotAssigned, so they clear
            // the assignment instead of failing.
            m_CSMPObjectTab[_iMPIdx].AccessObject = this.getEnumAccessObject(_strObj);
        }

        /// <summary>
        /// Returns the CS object at table position iRecIdx, or null when the table is empty or the
        /// position is at or past its end.
        /// </summary>
        public CRecCSObject getCSObject(int iRecIdx)
        {
            if (this.getNumberOfCSObjects() <= 0)
            {
                return null;
            }
            if (iRecIdx >= this.getNumberOfCSObjects())
            {
                return null;
            }
            // The new instance is replaced at once, so the caller receives the table's own entry
            // and changes made through it reach the table.
            CRecCSObject recAckMP = new CRecCSObject();
            recAckMP = m_CSObjectsTab[iRecIdx];
            return recAckMP;
        }


        // ------ end of CS Objects -------


        // ------ CS MP Objects -------
        // allow to update all dependencies at once
        public int getSizeOfRecCSMPObject()
        {
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecCSMPObject));
        }

        public int getNumberOfCSMPObjects()
        {
            if (this.m_CSMPObjectTab == null)
            {
                return 0;
            }
            else
            {
                return m_CSMPObjectTab.Length;
            }
        }

        /// <summary>
        /// Returns the MP access object at position iRecIdx, or null when the table is empty or the
        /// position is at or past its end; the stored entry itself is returned.
        /// </summary>
        public CRecMPAccessObject getCsMPAccessObject(int iRecIdx)
        {
            if (this.getNumberOfCSMPObjects() <= 0)
            {
                return null;
            }
            if (iRecIdx >= this.getNumberOfCSMPObjects())
            {
                return null;
            }
            CRecMPAccessObject recCSMPObject = new CRecMPAccessObject();
            recCSMPObject = m_CSMPObjectTab[iRecIdx];
            return recCSMPObject;
        }

        /// <summary>
        /// Reads a TRecCSMPObject from the buffer start, copying the VOB x and y bytes and turning
        /// the 16-bit CS object ID into the TenAccessObject with the same number.
        /// </summary>
        public void assignRecOfCSMPObject(Byte[] pByteBuf, out CRecMPAccessObject RecCSMPObject)
        {
            CDModFileStructures.TRecCSMPObject tRecCSMPObject = new CDModFileStructures.TRecCSMPObject();
            int recSize = pByteBuf.Length;
            {
                GCHandle handle = GCHandle.Alloc(pByteBuf, GCHandleType.Pinned);
                object thisObject = Marshal.PtrToStructure(handle.AddrOfPinnedObject(),
                                                            typeof(CDModFileStructures.TRecCSMPObject));
                handle.Free();
                tRecCSMPObject = (CDModFileStructures.TRecCSMPObject)thisObject;
            }

            RecCSMPObject = new CRecMPAccessObject();
            RecCSMPObject.VOBx = tRecCSMPObject.VobX;
            RecCSMPObject.VOBy = tRecCSMPObject.VobY;
            try
            {
                // An ID of 3, for example, becomes the TenAccessObject whose numeric value is 3.
                RecCSMPObject.AccessObject = (TenAccessObject)tRecCSMPObject.CSObjectID;
            }
            catch (Exception _ex)
            {
                RecCSMPObject.AccessObject = TenAccessObject.eeCSO_NotAssigned;
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": unknown CSObject at " + RecCSMPObject.VOBx.ToString() + "." +  RecCSMPObject.VOBy.ToString());
            }
        }

        /// <summary>
        /// Writes the VOB coordinates and the access object as a TRecCSMPObject into the first
        /// bytes of pByteBuf.
        /// </summary>
        public void writeCSMPObject2ByteBuf(CRecMPAccessObject RecCSMPObject, ref Byte[] pByteBuf)
        {
            CDModFileStructures.TRecCSMPObject tRecCSMPObject = new CDModFileStructures.TRecCSMPObject();
            tRecCSMPObject.VobX = (byte)RecCSMPObject.VOBx;
            tRecCSMPObject.VobY = (byte)RecCSMPObject.VOBy;
            // The enum goes through Int32 to UInt16, so the stored ID is the enum's numeric value,
            // such as 5 for the member with value 5.
            tRecCSMPObject.CSObjectID = (UInt16) ((Int32) RecCSMPObject.AccessObject);

            int size = Marshal.SizeOf(tRecCSMPObject);
            IntPtr ptr = Marshal.AllocHGlobal(size);
            Marshal.StructureToPtr(tRecCSMPObject, ptr, true);

            if (pByteBuf.Length < size)
            {
                throw new DModGenerationException(P30DME_Resources.EXC_INCORRECTBUFFERSIZE + ": CSMPObjectTable");
            }

            Marshal.Copy(ptr, pByteBuf, 0, size);
            Marshal.FreeHGlobal(ptr);  
        }


        /// <param name="_strAccessActionName">AccessAction name with or w/o flags</param>
        /// <returns>true if the access action was found and updated</returns>
        public bool setCSObjectOper(string _strAccessActionName,
                                    string _strCSObject)
        {
            // Starts as false and only becomes true after the matching entry has been updated.
            bool bAccessActionFound = false;

            if (this.getNumberOfCSMPObjects() <= 0)
                return bAccessActionFound;

            if (this.m_CSOperObjectsTab.Length == 0)
                return bAccessActionFound;

            // FindIndex returns the first entry whose name equals the given text, so an entry
            // such as "ReadAll" listed before "Read" is skipped when "Read" is asked for.
            int iIdx = Array.FindIndex(this.m_CSOperObjectsTab, element =>
                               String.Equals(element.ApplActnName, _strAccessActionName));
            if ((iIdx < 0) || (iIdx >= this.m_CSOperObjectsTab.Length))
            {
                return bAccessActionFound;
            }

            // prefix does not help to get right one
            if (!(String.Equals(m_CSOperObjectsTab[iIdx].ApplActnName, _strAccessActionName)))
            {
                return bAccessActionFound;
            }
            // Surrounding blanks are removed before storing, so " Obj1 " is kept as "Obj1".
            this.m_CSOperObjectsTab[iIdx].CSObject = _strCSObject.Trim();
            bAccessActionFound = true;

            return bAccessActionFound;
        }

        public int getSizeOfRecCSOperObject()
        {
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecCSOperObject));
        }

        public int getNumberOfCSOperObjects()
        {
            if (this.m_CSOperObjectsTab == null)
            {
                return 0;
            }
            else
            {
                return m_CSOperObjectsTab.Length;
            }
        }

        /// <summary>
        /// Returns the operation object at position iRecIdx, or null when the table is empty or the
        /// position is at or past its end; the stored entry itself is returned.
        /// </summary>
        public CRecCSOperObject getCSOperObject(int iRecIdx)
        {
            if (this.getNumberOfCSOperObjects() <= 0)
            {
                return null;
            }
            if (iRecIdx >= this.getNumberOfCSOperObjects())
            {
                return null;
            }
            CRecCSOperObject recCSOperObject = new CRecCSOperObject();
            recCSOperObject = m_CSOperObjectsTab[iRecIdx];
            return recCSOperObject;
        }

        public int getSizeOfRecCSAction()
        {
            return Marshal.SizeOf(typeof(CDModFileStructures.TRecCSAction));
        }

        public int getNumberOfCSActions()
        {
            if (this.m_CSActionsTab == null)
            {
                return 0;
            }
            else
            {
                return m_CSActionsTab.Length;
            }
        }

        /// <summary>
        /// Returns the action at position iRecIdx, or null when the table is empty or the position
        /// is at or past its end; the stored entry itself is returned.
        /// </summary>
        public CRecCSAction getCSAction(int iRecIdx)
        {
            if (this.getNumberOfCSActions() <= 0)
            {
                return null;
            }
            if (iRecIdx >= this.getNumberOfCSActions())
            {
                return null;
            }
            CRecCSAction recCSAction = new CRecCSAction();
            recCSAction = m_CSActionsTab[iRecIdx];
            return recCSAction;
        }

        /// <param name="_strAccessAction">AccessAction name</param>
        /// <returns>found name es complete Access action | 'null'</returns>
        public CRecCSAction findAccessAction(string _strAccessAction)
        {
            if (String.IsNullOrEmpty(_strAccessAction))
                return null;

            int iRecs = this.getNumberOfCSActions();
            if (iRecs <= 0)
                return null;

            int iIdx = 0;
            while (iIdx < iRecs)
            {
                // check for match
                if (this.m_CSActionsTab[iIdx].ActionName.Equals(_strAccessAction))
                {
                    break;
                }

                // point to next rec
                iIdx++;
            } // end of while (iIdx < iRecs)
            // When the loop runs to the end without a break, iIdx equals the record count and the
            // method reports no match.
            if (iIdx >= this.getNumberOfCSActions())
            {
                return null;
            }
            CRecCSAction recCSAction = new CRecCSAction();
            recCSAction = m_CSActionsTab[iIdx];
            return recCSAction;
        }


        // flags of CSO
        // 0x1000 - CSN_KF1_INVISIBLE
        // 0x8000 - CSN_ATTRW_READONLYFPC
        public int IdKF1_INVISIBLE
        {
            // Each flag is a single, distinct bit (bit 12 here, bit 15 below), so both can be
            // tested on one flags word with a bitwise AND.
            get { return 0x1000; }
        }

        public int IdATTRW_READONLYFPC
        {
            get { return 0x8000; }
        }

        /// <summary>
        /// provide number of entries to build up a list in editor
        /// </summary>
        public int getAnzListFctGrpCategories
        {
            // Number of function-group categories, used by the editor to size its list.
            get { return this.saListFctGrpCategories.Length; }
        }

        /// <summary>
        /// take item from internal array to store in data model
        /// </summary>
        public String getItemFctGrpCategory(int _Idx)
        {
            // A null or empty list, or an index outside the list, yields "" instead of an
            // exception.
            if (this.saListFctGrpCategories == null)
                return "";

            if (this.saListFctGrpCategories.Length == 0)
                return "";

            // Valid indexes run from 0 to Length-1, so a list of 4 accepts 0 to 3.
            if ((_Idx < 0) || (_Idx > this.saListFctGrpCategories.Length - 1))
                return "";

            return this.saListFctGrpCategories[_Idx];
        }

        /// <summary>
        /// provide the CS objects befor loading or building the data model
        /// </summary>
        public String getPreDefCSObjectName(TenAccessObject _enAccessObject)
        {
            // The enum's numeric value is used as the list position, so the predefined list must
            // hold its objects in enum order; getAccesObjectID relies on the same order in
            // reverse.
            return this.m_CSObjectsTabPreDef[(int)_enAccessObject].ObjectName;
        } // end of getPreDefCSObjectName()


        /// <summary>
        /// number of CS Objects based on the number of elements in TenAccessObject
        /// </summary>
        public int getNumberOfPreDefCSObjects()
        {
            return this.m_CSObjectsTabPreDef.Count;
        } // end of getNumberOfPreDefCSObjects()


        /// <summary>
        /// take object name to find it in CSO list
        /// </summary>
        /// <returns>-1 / object name is invalid</returns>
        public int getAccesObjectID(string _strObjectName)
        {
            int iRecIdx = 0;
            int iObjID = -1;

            if (this.m_CSObjectsTabPreDef.Count <= 0)
                return iObjID;

            do
            {
                if (_strObjectName == this.m_CSObjectsTabPreDef[iRecIdx].ObjectName)
                {
                    iObjID = iRecIdx;
                    break;
                }

                iRecIdx++;      // search next
            }
            while (iRecIdx < this.m_CSObjectsTabPreDef.Count);

            return iObjID;
        } // end of getAccesObjectID(String _strObjectName)


        /// <summary>
        /// convert name into enum
        /// </summary>
        /// <returns>eeCSO_NotAssigned / already assign default - should not happen</returns>
        public TenAccessObject getEnumAccessObject(string _strObjectName)
        {
            // A name found at position 2, for example, is turned into the TenAccessObject whose
            // numeric value is 2; a name that is not found gives -1 and so eeCSO_NotAssigned.
            int iObjID = this.getAccesObjectID(_strObjectName);
            if (iObjID < 0)
            {
                return TenAccessObject.eeCSO_NotAssigned;
            }

            try
            {
                // a plain cast leaves the try block empty, which Mono's JIT can't compile
                return (TenAccessObject)Enum.ToObject(typeof(TenAccessObject), iObjID);
            }
            catch
            {
                return TenAccessObject.eeCSO_NotAssigned;
            }
        }

    } // end of public class dataModel
} // end of namespace CsDMod
