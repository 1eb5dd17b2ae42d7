using System;
using System.Collections.Generic;

using MelbeZo.Globals;

namespace Measurement_Data_Database
{
    public class MDDB
    {
        #region variable_declaration
        //Array containing ddb data base
        public tstDdbSignal[] gDdbSigDb;
        //Array containing the Analog Database
        public tstAnalogVals[] gAnalogDb;


        #endregion
        //Singleton
        private MDDB()
        {	
            //create the objects for ddb and Analog variables
            gDdbSigDb = new tstDdbSignal[351];
            // The array sizes fix the valid record numbers: 0 to 350 for signals and 0 to 104 for
            // analog values.
            gAnalogDb = new tstAnalogVals[105];
            //Make the Data base for ddb and analog variables
            this.InitMDDB();
        }

        private static IDictionary<tePhase, MDDB> instances = new Dictionary<tePhase, MDDB>();

        public static MDDB GetInstance(tePhase key)
        {
            MDDB instance = null;
            // The lock makes the lookup and insert one step, so two threads asking for a new phase
            // at once still get a single shared store. Only creation is locked; reads and writes
            // on the arrays below are not.
            lock (instances)
            {
                if (!instances.TryGetValue(key, out instance))
                {
                    // One store is created per phase on first request and kept for the life of the
                    // process, so every caller asking for the same phase shares the same arrays.
                    instance = new MDDB();
                    instances.Add(key, instance);
                }
            }
            return instance;
        }

        #region method_definition
	    //InitMDDB
	    //This method is to initialize the in-built data Base
	    //i/p  : None
	    //o/p  : None
        public void InitMDDB()
        {
            // All slots share one timestamp taken here, so a slot that has never been written
            // still shows when the store was built.
            DateTime myDate = DateTime.Now; 

            //Initialize the DDB Array
            for (int i32Index = 0; i32Index < gDdbSigDb.Length; i32Index++)
            {
                // The record types are value types, since their fields are set on array slots that
                // were never constructed. Every read and write therefore copies a whole record.
                gDdbSigDb[i32Index].boCellValue = false;
                gDdbSigDb[i32Index].eDataStatus = teDataStatus.DATA_NOT_RECEIVED;
                gDdbSigDb[i32Index].dtTimeStamp = myDate; 
			}
            
            //Initialize the Analog Array
            for(int i32Index = 0; i32Index < gAnalogDb.Length; i32Index++)
            {
                gAnalogDb[i32Index].sCellValue = 0.00f;
                gAnalogDb[i32Index].eDataStatus = teDataStatus.DATA_NOT_RECEIVED;
                gAnalogDb[i32Index].dtTimeStamp = myDate;
            }
        }

        //WriteAnalogRecord
        //This method is to write the analog record in in-built data Base
        //i/p  : i32RecNo   - Analog record number (Row Id is Table)
        //       stAnalogVal	- receieved values from target
        //o/p  : true if succeed
        public bool WriteAnalogRecord(int i32RecNo, tstAnalogVals stAnalogVal)
        {
            if (i32RecNo <= gAnalogDb.Length - 1)
            {
                // The caller's record replaces the slot as it is. Its status and timestamp are
                // stored as given and are not set to received here.
                gAnalogDb[i32RecNo] = stAnalogVal;
                return true;
            }
            else
            {
                return false;
            }
        }

        //ReadAnalogRecord
        //This method is to read the analog record in in-built data Base
        //i/p  : i32RecNo    - Analog record number (Row Id is Table)
        //		 stAnalogVal	- structure to fill the read record data
        //o/p  : true if succeed
        public bool ReadAnalogRecord(int i32RecNo, out tstAnalogVals stAnalogVal)
        {
            if (i32RecNo <= gAnalogDb.Length - 1)
            {
                stAnalogVal = gAnalogDb[i32RecNo];
                return true;
            }
            else
            {
                // On an out-of-range number the caller gets an empty record and false, so the out
                // value is always assigned.
                stAnalogVal = new tstAnalogVals();
                return false;
            }
        }

        //ReadAnalogField
        //This method is to read any Field value from analog DB for particular record
        //i/p  : i32RecNo	- Analog record number (Row Id is Table)
        //		 eFieldType   - the field which is to be read in the record
        //o/p  : objFieldValue - Field value specified
        public bool ReadAnalogField(int i32RecNo, teDbFieldType eFieldType, out Object objFieldValue)
        {
            // Starts as null so that a false return, or a field the switch does not fill, leaves
            // the caller with null.
            objFieldValue = null;

            if (i32RecNo > gAnalogDb.Length - 1)
                return false;

            switch (eFieldType)
            {
                case teDbFieldType.CellValue:
                    objFieldValue = gAnalogDb[i32RecNo].sCellValue;
                    break;
                case teDbFieldType.DataStatus:
                    break;
                case teDbFieldType.TimeStamp:
                    break;
            }
            return true;
        }

        //WriteAnalogField
        //This method is to write any Field value in to analog DB for particular record
        //i/p  : i32RecNo	- Analog record number (Row Id is Table)
        //		 eFieldType   - the field which is to be written in the record
        //		 objFieldValue - Field value specified
        //o/p  : true if succeed
        public bool WriteAnalogField(int i32RecNo, teDbFieldType eFieldType, Object objFieldValue)
        {
            if (i32RecNo > gAnalogDb.Length - 1)
                return false;

            switch (eFieldType)
            {
                case teDbFieldType.CellValue:
                    // The value must be boxed as a float. A boxed double or int throws an invalid
                    // cast instead of converting, for example a double 1.5 passed here.
                    gAnalogDb[i32RecNo].sCellValue = (float)objFieldValue;
                    // Writing a value also marks the slot as received, but the timestamp stays
                    // unchanged until it is written separately.
                    gAnalogDb[i32RecNo].eDataStatus = teDataStatus.DATA_RECEIVED;
                    break;
                case teDbFieldType.DataStatus:
                    gAnalogDb[i32RecNo].eDataStatus = (teDataStatus)objFieldValue;
                    break;
                case teDbFieldType.TimeStamp:
                    // Only the timestamp changes, and the status is left as it was.
                    gAnalogDb[i32RecNo].dtTimeStamp = (System.DateTime)objFieldValue;
                    break;
            }

            return true;
        }

        //WriteDdbRecord
        //This method is to write the DDB record in in-built data Base
        //i/p  : i32RecNo	- ddb record number (Row Id is Table)
        //		 stDdbRec	- structure containing the record values
        //o/p  : true if Recevied data has been written into in-built DB
        public bool WriteDdbRecord(int i32RecNo, tstDdbSignal stDdbRec)
        {
            if (i32RecNo > gDdbSigDb.Length - 1)
                return false;

            // As with analog records, the whole record is copied in, including its status and
            // timestamp.
            gDdbSigDb[i32RecNo] = stDdbRec;
            return true;
        }

        //ReadDdbRecord
        //This method is to read the DDB record from the Data Base
        //i/p  : i32RecNo	- the record number to be read
        //		 stOutDdbRec	- structure to fill the read record data
        //o/p  : true if specified data is read from in-built DB
        public bool ReadDdbRecord(int i32RecNo, out tstDdbSignal stOutDdbRec)
        {
            if (i32RecNo > gDdbSigDb.Length - 1)
            {
                stOutDdbRec = new tstDdbSignal();
                return false;
            }
            else
            {
                stOutDdbRec = gDdbSigDb[i32RecNo];
                return true;
            }
        }

        //ReadDdbField
        //This method is to read the field data from the Data Base
        //i/p  : i32RecNo	- the record number to be read
        //		 eFieldType	- the field to be read
        //o/p  : objFieldValue - the read field value
        public bool ReadDdbField(int i32RecNo, teDdbSigField eFieldType, out Object objFieldValue)
        {
            objFieldValue = null;

            if (i32RecNo > gDdbSigDb.Length - 1)
                return false;


            switch (eFieldType)
            {
                case teDdbSigField.CellValue:
                    // The field is returned boxed, so callers must unbox it to bool, teDataStatus
                    // or DateTime to match the field they asked for.
                    objFieldValue = gDdbSigDb[i32RecNo].boCellValue;
                    break;
                case teDdbSigField.DataStatus:
                    objFieldValue = gDdbSigDb[i32RecNo].eDataStatus;
                    break;
                case teDdbSigField.TimeStamp:
                    objFieldValue = gDdbSigDb[i32RecNo].dtTimeStamp;
                    break;
            }
            return true;
        }

        //WriteDdbField
        //This method is to write the DDB record field in in-built data Base
        //i/p  : i32RecNo	- record number
        //		 eFieldType	- ddb signal data base filed input
        //		 objFieldValue	- value to be written
        //o/p  : true if Recevied data has been written into in-built DB
        public bool WriteDdbField(int i32RecNo, teDdbSigField eFieldType, Object objFieldValue)
        {
            if (i32RecNo > gDdbSigDb.Length - 1)
                return false;

            switch (eFieldType)
            {
                case teDdbSigField.CellValue:
                    // The value must be boxed as a bool, or the cast throws. A successful write
                    // marks the signal as received, while its timestamp is kept.
                    gDdbSigDb[i32RecNo].boCellValue = (bool)objFieldValue;
                    gDdbSigDb[i32RecNo].eDataStatus = teDataStatus.DATA_RECEIVED;
                    break;
                case teDdbSigField.DataStatus:
                    // Setting the status directly allows a slot to be marked as not received again
                    // without touching its value.
                    gDdbSigDb[i32RecNo].eDataStatus = (teDataStatus)objFieldValue;
                    break;
                case teDdbSigField.TimeStamp:
                    gDdbSigDb[i32RecNo].dtTimeStamp = (System.DateTime)objFieldValue;
                    break;
            }
            return true;
        }
        #endregion
    }
}
