using System;
using System.IO;

namespace Studio.Tools.CCT.Data.FileOperations.Abstracts
{
    /// <summary>
    /// The class SaveCurveCSV contains the abstract methods to save a Curve like CSV.
    /// </summary>
    public abstract class SaveCurveCSV
    {
        #region Const strings section

        /// <summary>
        /// This attribute defines the application name string.
        /// </summary>
        public static string APP = "APP: ";
        /// <summary>
        /// This attribude defines the type name string.
        /// </summary>
        public static string TYPE = "TYPE: ";
        /// <summary>
        /// This attribute defines the format name string of the file.
        /// </summary>
        public static string FORMAT = "FORMAT: ";
        /// <summary>
        /// This attribute defines the model name string
        /// </summary>
        public static string MODEL = "MODEL: ";
        /// <summary>
        /// This attribute defines the version name string of the curve..
        /// </summary>
        public static string VERSION = "VERSION: ";
        /// <summary>
        /// This attribute defines the domain name string.
        /// </summary>
        public static string DOMAIN = "DOMAIN: ";
        /// <summary>
        /// This attribute defines the subdomain name string.
        /// </summary>
        public static string SUBDOMAIN = "SUBDOMAIN: ";
        /// <summary>
        /// This attribute defines the new line character and the end of line on the flow writer.
        /// </summary>
        public static string NEW_LINE = "\n";
        /// <summary>
        /// This attribute defines the NAME string.
        /// </summary>
        public static string NAME = "NAME: ";
        /// <summary>
        /// This attribute defines the blank record.
        /// </summary>
        public static string BLANC_RECORD = string.Empty;
        /// <summary>
        /// This attribute defines the DESCRIPTION string.
        /// </summary>
        public static string DESCRIPTION = "DESCRIPTION: ";
        /// <summary>
        /// This attribute defines the REFERENCE string.
        /// </summary>
        public static string REFERENCE = "REFERENCE: ";
        /// <summary>
        /// This attribute defines the terminator record of the file (Ctrl Z).
        /// </summary>
        public static string CONTROL_Z = "\x1A";

        #endregion

        #region Member attributes section

        /// <summary>
        /// This attribute contains the curve who is gonna be saved.
        /// </summary>
        protected Curve mCv;
        /// <summary>
        /// This attribute contains the text stream writer.
        /// </summary>
        protected StreamWriter mSw;
        /// <summary>
        /// This attribute indicates if the operation was not completed because it was cancelled.
        /// </summary>
        protected bool mOperationCancelled;

        #endregion

        #region Abstrac member methods section

        /// <summary>
        /// This method gets a string for cp point from the curve properly formatted.
        /// It concentrates the specific point formatting depending on the type of curve (CSV, PRX).
        /// </summary>
        protected abstract string GetDataLine(CurvePoint cp);

        #endregion

        #region Properties section

        /// <summary>
        /// This attribute get or sets the curve to be saved.
        /// This is the information for the operation.
        /// </summary>
        protected Curve Cv
        {
            get { return mCv; }
            set { mCv = value; }
        }

        /// <summary>
        /// This attribute gets or sets the text stream writer.
        /// This is the destination for this operation.
        /// </summary>
        protected StreamWriter Sw
        {
            get { return mSw; }
            set { mSw = value; }
        }

        #endregion

        #region Constructor section

        /// <summary>
        /// This constructor intializes a Save Curve CSV operation.
        /// </summary>
        public SaveCurveCSV()
        {
            mOperationCancelled = false;
        }

        #endregion

        #region Member methods section

        /// <summary>
        /// This method opens the destination stream. It can throw an exception when there is an IO error.
        /// </summary>
        protected int OpenStream()
        {
            // Codes: -1 no curve, -2 empty or null path, 0 opened; exceptions from creating the
            // file escape to the caller.
            if (Cv == null)
            {
                return -1;
            }

            string path = Cv.FilePath;

            if (String.IsNullOrEmpty(path))
            {
                return -2;
            }

            // The writer overwrites any existing file at the path and uses "\n" so every WriteLine
            // ends with a bare line feed instead of the platform's CR LF.
            Sw = new StreamWriter(path);
            Sw.NewLine = NEW_LINE;
            // A constructor never yields null, so once the writer is built this method returns 0
            // and -3 is never produced.
            if (Sw != null)
            {
                return 0;
            }
            else
            {
                return -3;
            }

        }

        /// <summary>
        /// This method closes the destination stream. It can throw an exception when there is an IO error.
        /// </summary>
        protected void CloseStream()
        {
            if (Sw != null)
            {
                Sw.Close();
            }
        }

        /// <summary>
        /// This method writes a CSV/PRX header to the destination stream. 
        /// It can throw an exception when there is an IO error.
        /// </summary>
        protected virtual int WriteHeader()
        {
            //
            // 1st Control Block: 
            //

            if ((Sw == null) || (Cv == null))
            {
                return -1;
            }

            try
            {

                // APP:
                Sw.WriteLine(APP + Cv.App);

                // TYPE:
                Sw.WriteLine(TYPE + Cv.Type);

                // FORMAT:
                Sw.WriteLine(FORMAT + Cv.Format);

                // MODEL:
                Sw.WriteLine(MODEL + Cv.Model);

                // VERSION:
                string strVersion = GetCurveVersion();
                Sw.WriteLine(VERSION + strVersion);

                // DOMAIN:
                Sw.WriteLine(DOMAIN + Cv.Domain);

                // SUBDOMAIN:
                Sw.WriteLine(SUBDOMAIN + Cv.SubDomain.ToString());

                // REFERENCE:
                Sw.WriteLine(REFERENCE + Cv.NameLowHighFormated);

                // DESCRIPTION:
                Sw.WriteLine(DESCRIPTION + Cv.Description);

                // CONTROL_Z;
                Sw.WriteLine(BLANC_RECORD);
                // The blank record and the Ctrl Z character end the first control block; the point
                // count follows as the second block and must equal the number of lines WriteBody
                // emits.
                Sw.WriteLine(CONTROL_Z);

                //
                // 2nd Control Block:
                //
                Sw.WriteLine(Cv.Points.Count.ToString());
            }
            catch (Exception)
            {
                // Write failures inside the header are turned into -2 here, so SaveCurve reports
                // them as -3 rather than -10.
                return -2;
            }

            return 0;
        }

        /// <summary>
        /// This method gets the version name of the curve based on the curve version parameter.
        /// It concentrates the specific string versioning depending on the type of curve (CSV, PRX).
        /// </summary>
        protected virtual string GetCurveVersion()
        {
            // Without a template the VERSION line is written with an empty value rather than
            // failing the header.
            if ((Cv == null) || (Sw == null) || (Cv.Template == null))
            {
                return string.Empty;
            }
            
            return Cv.Template.Id;
        }

        /// <summary>
        /// This method writes a CSV/PRX body to the destination stream. It can throw an exception when
        /// there is an IO error.
        /// </summary>
        protected virtual int WriteBody()
        {
            if ((Sw == null) || (Cv == null))
            {
                return -1;
            }

            string strLnPoint = string.Empty;

            foreach (CurvePoint cp in Cv.Points)
            {
                strLnPoint = GetDataLine(cp);

                // The flag is checked after formatting but before writing, so a cancelled save
                // stops with the points already written left in the file, fewer than the count in
                // the header.
                if (mOperationCancelled)
                {
                    return -1;
                }
                
                Sw.WriteLine(strLnPoint);
            }

            return 0;
        }

        /// <summary>
        /// This method writes a CSV/PRX footer to the destination stream. It can throw an exception when
        /// there is an IO error.
        /// </summary>
        protected virtual int WriteFooter()
        {
            // Subclasses may override this to append trailing records; the base format has none.
            return 0;
        }

        /// <summary>
        /// This method saves a curve CSV to a stream.
        /// </summary>
        public int SaveCurve(Curve cv)
        {
            //
            // The curve has null references
            //

            if (cv == null)
            {
                // No state is touched for a null curve, so the previous curve and writer remain as
                // they were.
                return -1;
            }

            //
            // We set the curve
            //

            this.Cv = cv;

            //
            // Release permission to modify the curve
            //

            Cv.LockRelease();

            //
            // We open the stream to the destination file
            //
            int result;
            try
            {
                result = OpenStream();
            }
            catch (Exception)
            {
                result = -2;
            }
            // Any open failure maps to -2; the curve is locked again before returning.
            if (result != 0)
            {
                // Operation error
                Cv.LockCreate();
                return -2;
            }

            // Return codes: -3 header, -4 body or cancel, -5 footer, -10 unexpected exception; the
            // finally block closes the file in all of these.
            try
            {
                //
                // Write the CSV header to the stream
                //
                result = WriteHeader();
                if (result != 0)
                {
                    // Operation error
                    return -3;
                }
                
                result = WriteBody();
                if (result != 0)
                {
                    // Operation error
                    return -4;
                }

                result = WriteFooter();
                if (result != 0)
                {
                    // Operation error
                    return -5;
                }
            }
            catch (Exception)
            {
                // Exceptions from GetDataLine or writing the body land here.
                return -10;
            }
            finally
            {
                //
                // We close the destination writer.
                //
                CloseStream();

                // Resetting the flag lets the same instance be reused for another save after a
                // cancel.
                mOperationCancelled = false;

                //
                // Lock the curve again
                //
                Cv.LockCreate();
            }

            // The curve is locked again on every return after LockRelease.
            return 0;


        }

        #endregion


    }
}
