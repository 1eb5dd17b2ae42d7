/*
 * Writes a curve to a text file. The file has two header lines, then a NAME line, then one "X, Y"
 * line per point, then two footer lines. SaveCurve opens the StreamWriter and sets the shared SW
 * and CvName fields, then calls writeHeader, the point loop and writeFooter in that order. The
 * helpers read those fields, so the fields must be set first. Numbers are written with their
 * current-culture ToString, and replaceCoordFormats turns a decimal comma into a dot. SaveCurve
 * returns 0 on success, -1 for a missing curve, path or point list, and -2 when opening or writing
 * fails.
 */
#region Namespaces
using System;
using System.IO;
using System.Collections.Generic;
using Studio.Tools.CCT.Data.FileOperations.Abstracts;
using UserCurveTool.Languages;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;
using System.Text.RegularExpressions;
#endregion

namespace Studio.Tools.CCT.Data.FileOperations
{
    public class SaveDccFile_Strategy : ISaveCurveStrategy
    {
        #region strings for generate *.dcc file
        /// <summary>
        /// Each literal carries its own leading spaces: device lines start at column zero, table
        /// lines are indented by one space, and the NAME line by two.
        /// </summary>
        static private string BEGIN_CURR_DEVICE = "BEGIN CURR-DEVICE";
        static private string BEGIN_TABLE = " BEGIN TABLE";
        static private string NAME = "  NAME";
        static private string END_TABLE = " END TABLE";
        static private string END_CURR_DEVICE = "END CURR-DEVICE";
        static private string CORD_SEPARATOR = ", ";
        #endregion

        protected StreamWriter mSW;

        protected StreamWriter SW
        {
            get { return this.mSW; }
            set { this.mSW = value; }
        }

        protected string mCvName;

        protected string CvName
        {
            get { return this.mCvName; }
            set { this.mCvName = value; }
        }

        protected string mStrFullPath;

        protected string StrFullPath
        {
            get { return this.mStrFullPath; }
            set { this.mStrFullPath = value; }
        }

        /// <summary>
        /// Returns -1 when no writer is set, -2 if a WriteLine throws, and 0 otherwise. The NAME
        /// line is NAME, a space and CvName, so CvName must be assigned before this call.
        /// </summary>
        protected int writeHeader()
        {
            if (this.SW == null)
                return -1;

            try
            {
                this.SW.WriteLine(BEGIN_CURR_DEVICE);
                this.SW.WriteLine(BEGIN_TABLE);
                this.SW.WriteLine(NAME + " " + this.CvName);
            }
            catch (Exception)
            {
                return -2;
            }
            return 0;
        }

        /// <summary>
        /// Follows the same return codes as writeHeader and closes the table before the device
        /// block.
        /// </summary>
        protected int writeFooter()
        {
            if (this.SW == null)
                return -1;

            try
            {
                this.SW.WriteLine(END_TABLE);
                this.SW.WriteLine(END_CURR_DEVICE);
            }
            catch (Exception)
            {
                return -2;
            }
            return 0;
        }

        /// <summary>
        /// Mode 0 takes the padded "X, " text and counts its commas. With exactly one comma, which
        /// is only the separator as in "-1, ", the text is returned unchanged. With two or more,
        /// the first comma is the decimal one and becomes a dot, so "-0,12, " turns into "-0.12, ".
        /// Mode 1 takes bare Y text and replaces its first comma, so "0,5" gives "0.5". Null or
        /// empty input gives null.
        /// </summary>
        private string replaceCoordFormats(string inputStr, int mode)
        {
            if (string.IsNullOrEmpty(inputStr))
                return null;
            string pattern = ",";
            string replacement = ".";
            string outputStr;

            Regex regex = new Regex(pattern);
            if (mode == 0)
            {
                //only for X input value
                int count = 0;
                for (Match m = regex.Match(inputStr); m.Success; m = m.NextMatch())
                    count++;

                switch (count)
                {
                    case 1:     //X = -1
                        outputStr = inputStr;
                        break;
                    case 2:     //X = -0,12
                    default:    //X =  0,12
                        outputStr = regex.Replace(inputStr, replacement, 1);
                        break;
                }
            }
            else
            {
                outputStr = regex.Replace(inputStr, replacement, 1);
            }
            return outputStr;

        }

        /// <summary>
        /// X and the separator are left-aligned in a 12-character field after four spaces, so Y
        /// values line up while the X text is shorter than that. The comma-to-dot swap keeps the
        /// length, so the padding survives it.
        /// </summary>
        private string getDataLine(CurvePoint cp)
        {
            if (cp == null)
                return string.Empty;

            return replaceCoordFormats(String.Format("    {0,-12}", (cp.X.ToString() + CORD_SEPARATOR)), 0) 
                             + replaceCoordFormats(cp.Y.ToString(), 1);
        }

        public int SaveCurve(Curve cv)
        {
            if (cv == null)
                return -1;

            this.StrFullPath = cv.FilePath;
            if (String.IsNullOrEmpty(this.StrFullPath))
                return -1;

            // Opened before the main try, so if the constructor throws, -2 is returned
            // without closing a writer that was never opened.
            try
            {
                this.SW = new StreamWriter(this.StrFullPath);
            }
            catch (Exception)
            {
                return -2;
            }
            List<CurvePoint> cvPoints = null;
            this.CvName = cv.NameLowHighFormated;
            try
            {
                if (this.writeHeader() != 0)
                    return -2;

                cvPoints = cv.Points;
                if(cvPoints == null)
                    return -1;

                // Points are written in the order that List.Sort gives through CurvePoint's
                // comparison. If Sort throws, the method returns -2.
                cvPoints.Sort();
                foreach (CurvePoint cp in cvPoints)
                {
                    // A point whose X is exactly 1.0 is left out of the file.
                    if (cp.X == 1.0)
                        continue;

                    string curveLine = this.getDataLine(cp);
                    this.SW.WriteLine(curveLine);
                }

                // A footer failure is turned into an exception so it takes the same -2 path as the
                // other write errors.
                if(this.writeFooter()!=0)
                    throw new Exception();
            }
            catch(Exception)
            {
                return -2;
            }
            finally
            {
                // Runs on every exit after the writer was opened, including the early -1 and -2
                // returns inside the try.
                this.SW.Close();
            }
            return 0;
        }
    }
}
