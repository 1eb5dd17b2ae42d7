using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Threading;
using System.Linq;

using UserCurveTool.Languages;
using ZedGraph;

using Studio.Tools.CCT.Data.FileOperations.Abstracts;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;
using Studio.Tools.CCT.Data.Interface;
using Studio.Tools.CCT.Data.Templates;

namespace Studio.Tools.CCT.Data
{
	public class Curve : IStoredInFileElement,
                              IModifiedElement
    {
        public const int MinCurvePoints = 1;              // lowest   curve points limit (according ICD rev.P)
        public const int MaxCurvePoints = 256;            // highest  curve points limit (according ICD rev.P)
        public const int TEMPLATE_NAME_LENGTH = 48;
        public const int FORMULA_NAME_LENGTH  = 48;
        private const char PADING_CHAR        = ' ';

        public const int CURVE_NAME_LOW_LENGTH =  16;
        public const int CURVE_NAME_HIGH_LENGTH = 16;
        public const int CURVE_NAME_LENGTH = CURVE_NAME_LOW_LENGTH + CURVE_NAME_HIGH_LENGTH;

        public enum CurveCreationMethod
        {
            ByFormula,
            ByHand,
            ByExtraction,
            ByLoad,
            BySend
        };

        public enum CurveSourceType
        {
            Unknown,
            CsvFile,
            CrvFile
        }

		public static int TemplateAndFormulaName_CodepageNumber = 1252;      // codepage for correct template name and formula name encoding/decoding

        public static int LanguageVersion
        {
            get { return 1; } // 1 == Old (the first version of file storage)
        }

        public eCurveCharacteristicType CharacteristicType
        {
            get
            {
                eCurveCharacteristicType characteristic = eCurveCharacteristicType.eUnknown;

                if (this.ShadowParent == null)
                {   // if user curve
                    if(this.Template != null)
                    {
                        characteristic = this.Template.CurveCharacteristicType;
                    }
                }
                else
                {   // if shadow curve
                    characteristic = this.ShadowParent.CharacteristicType;
                }

                return characteristic;
            }
        }

        public string Model
        {
            get
            {
                if (this.ShadowParent == null)
                    return mModel;
                else
                    return ShadowParent.Model;
            }

            set { mModel = value; }

        }

        public string Reference
        {
            get { return mReference; }
            set { mReference = value; }
        }

        public CurveCreationMethod CreationMethod
        {
            get
            {
                if (ShadowParent == null)
                    return mCreationMethod;
                else
                    return ShadowParent.CreationMethod;
            }

            set { mCreationMethod = value; }
        }
        public CurveSourceType SourceType
        {
            get { return mSourceType; }
        }
        public string FormulaName
        {
            get
            {
                string formulaNameFromParent = string.Empty;
                if (ShadowParent == null)
                    formulaNameFromParent = CutStringToLength(this.mFormulaName, FORMULA_NAME_LENGTH);
                else
                    formulaNameFromParent = ShadowParent.FormulaName;

                // Always 48 characters. The owned name is cut first, then padded with spaces, so
                // the binary layout stays fixed.
                return formulaNameFromParent.PadRight(FORMULA_NAME_LENGTH, PADING_CHAR);
            }
            set 
            {
                // Stored trimmed, so padding read back from a file is not kept.
                mFormulaName = CutStringToLength(value, FORMULA_NAME_LENGTH).Trim();
            }
        }
        public string TemplateNameFormated
        {
            get
            {
                string name = string.Empty;

                if (Template != null)                 // if has template
                {
                    name = Template.Name;
                    name = CutStringToLength(name, TEMPLATE_NAME_LENGTH);
                }
                return name.PadRight(TEMPLATE_NAME_LENGTH, PADING_CHAR); // pad to fix length
            }
        }
        private static string CutStringToLength(string p, int maxLength)
        {
            // Null, empty or a negative limit all give an empty string.
            if (string.IsNullOrEmpty(p) || (maxLength < 0))
                return string.Empty;

            string cutted = string.Empty;

            try
            {
                if (p.Length > maxLength)
                    cutted = p.Substring(0, maxLength);
                else
                    cutted = p;
            }
            catch (ArgumentOutOfRangeException)
            {
                cutted = p;
            }
            return cutted;
        }
        public string Name
        {
            get 
            {
                string name = string.Empty;
                if (ShadowParent == null)
                {
                    name = NameLow;
                    if (string.IsNullOrEmpty(NameHigh) == false)
                        name = name + " " + NameHigh;
                }
                else
                {
                    // A shadow curve shows its parent's name with a localized suffix and never
                    // uses its own mName.
                    name = string.Format("{0} [{1}]", ShadowParent.Name, LanguageResources.GetString("ProductView"));
                }
                return name;
            }
        }
        public string NameLow
        {
            get 
            {
                string nameLowFromParent = string.Empty;
            	if (ShadowParent == null)
                    nameLowFromParent = CutStringToLength(this.mName, CURVE_NAME_LOW_LENGTH);
                else
                    nameLowFromParent = ShadowParent.NameLow;

                return nameLowFromParent;
            } 
            set 
            {
                mName = value.Trim();
            }
        }
        private string NameHigh
        {
            get 
            { 
                string nameHighFromParent = string.Empty;
                
                if (ShadowParent == null)
                {
                    // Only extracted curves carry the high half of the name, and it is the
                    // localized "Extracted" text.
                    if (CreationMethod == Curve.CurveCreationMethod.ByExtraction)
                        nameHighFromParent = LanguageResources.GetString("Extracted");
                }
                else
                    nameHighFromParent = ShadowParent.NameHigh;

                nameHighFromParent = CutStringToLength(nameHighFromParent, CURVE_NAME_HIGH_LENGTH);
                
                return nameHighFromParent;
            } 
        }
        public string NameLowHighFormated
        {
            get
            {
                // Two fixed 16-character halves that together make CURVE_NAME_LENGTH (32).
                string padedNameLow = this.NameLow.PadRight(CURVE_NAME_LOW_LENGTH, PADING_CHAR);
                string padedNameHigh = this.NameHigh.PadRight(CURVE_NAME_HIGH_LENGTH, PADING_CHAR);

                return padedNameLow +  padedNameHigh;
            }
            set
            {
                string setName = value.Trim();

                if (setName.Length > CURVE_NAME_LOW_LENGTH)
                {
                    // A name longer than 16 characters is split: the first 16 go to NameLow, and
                    // the remainder is compared with the localized "Extracted" tag.
                    NameLow = setName.Substring(0, CURVE_NAME_LOW_LENGTH);

                    string extr = LanguageResources.GetString("Extracted").Trim();
                    string setted = setName.Substring(CURVE_NAME_LOW_LENGTH).Trim();

                    if (extr.CompareTo(setted) == 0)
                        CreationMethod = CurveCreationMethod.ByExtraction;
                }
                else
                    mName = setName;
            }
        }
        public string NameLowFormatedAsLowHigh
        {
            get
            {
                string padedNameLow = this.NameLow.PadRight(CURVE_NAME_LOW_LENGTH, PADING_CHAR);
                string padedNameHigh= string.Empty.PadRight(CURVE_NAME_HIGH_LENGTH, PADING_CHAR);

                return padedNameLow + padedNameHigh;
            }
        }

        public Curve(CurveDocument document)
            : this(null, document)
		{	
		}

        // curve stuff
        private string mApp         = string.Empty;  // 16 bytes, field II
        private string mBinaryType  = string.Empty;    
        private string mUserType    = string.Empty;    
        private string mFormat      = string.Empty;
        private string mName        = string.Empty;  // 32 bytes, field IV
        private string mModel       = string.Empty;  // field VI
        private string mVersion     = string.Empty;
        private string mDomain      = string.Empty;
        private string mReference   = string.Empty;  // filed IV - for compatibility with T063 only
        private string mFormulaName = string.Empty;
        private string mFileName    = string.Empty;
        private string mFileDir     = string.Empty;
        private bool   mModified;
        private CurveCreationMethod mCreationMethod;
        private CurveSourceType mSourceType;

        // document where curve is attached to (have effect on CFG file reading)
		private CurveDocument    mDocument;
 
        private System.IO.FileStream     mLockAsFile;     // lock file from other syncronized reader
		// curve points
		private List<CurvePoint> mPoints;
        private Template         mTemplate;
		private Color            mColor;
		private string           mDescription;
		private bool             mShowPoints = false;    // show points markers on graph?
        private bool             mShowView = false;      // show the view of curve?
        private Curve            mShadowCurve;           // pointet on curve modified 'on fly' i.e. before curve transmission to CT (Hz <-> dedgree; X 80% value)
        private Curve            mShadowParent;          // pointer to original curve
		private SymbolType       mPointSymbol;           // Symbol used for points...
		private bool             mInterpolated;
        private ISaveCurveStrategy mSaveStrategy;
        private int              mSubdomain;             // subdomain code which is defined in Fennoza device

        public const string FILE_EXTENTION_CRV           = ".crv";
        public const string FILE_EXTENTION_CSV           = ".csv";
        public const string FILE_EXTENTION_DCC           = ".dcc";

        /// <summary>
        /// Predefined culture info (ICD 0.3 - representing user curve fields with one digit after decimal point)
        /// </summary>
        private CultureInfo mArchivedCultureInfo;

		protected CurveDocument Document 
		{
			get 
			{
				return mDocument;
			}
		}

		//constructor ...

		public Curve(Template tmp, CurveDocument document)
		{
            mDocument = document;
			Init(tmp);
            Init_FennoZa();    
		}

        public Curve(Curve cv)
        {
            Template = cv.Template;
            mPoints = new List<CurvePoint>();
            FileName = cv.FileName;
            FileDir = cv.FileDir;
            mColor = cv.Color;
            NameLow = cv.NameLow;
            mDescription = cv.Description;
            mShowPoints = cv.ShowPoints;
            FormulaName = cv.FormulaName;
            mPointSymbol = cv.PointSymbol;
            mApp = cv.App;
            mUserType = cv.Type;
            mFormat = cv.Format;
            Model = cv.Model;
            mVersion = cv.Version;
            mDomain = cv.Domain;
            this.mSubdomain = cv.SubDomain;
            mBinaryType = cv.TypeForSend;
            mCreationMethod = cv.CreationMethod;
            mDocument = cv.Document;
        }

		private void Init(Template templ)
		{
            Template        = templ;
			mPoints         = new List<CurvePoint>();
			mFileName       = null;
            mFileDir        = null;
			mColor          = Color.Red;
			mName           = null;
			mDescription    = null;
			mShowPoints     = false;
            mShadowCurve    = null;
            mShadowParent   = null;
            mPointSymbol    = SymbolType.Default;
			mInterpolated   = false;

            mSaveStrategy = null;

            FormulaName = string.Empty;
		}

        /// <summary>
        /// set values after initialization by concrete types
        /// </summary>
        private void Init_FennoZa()
        {
            mApp            = "Courier";
            mBinaryType     = "Binary";
            mUserType       = "User Curve";
            mFormat         = "1.0";                        // XSD file - XML_CurveDefinitionItem.Format ... i.e. "1.0"
            Model           = string.Empty;
            mVersion        = string.Empty;
            mDomain         = "6";
            mSubdomain      = 0;
        }
        
        //properties...

        public Color Color 
		{
			get 
			{
				return mColor;
			}
			set
			{
				mColor = value;
			}
		}

		public SymbolType PointSymbol 
		{
			get 
			{
				return mPointSymbol;
			}
			set
			{
				mPointSymbol = value;
			}
		}

		public Template Template
		{
			get 
			{
                if (ShadowParent == null)
                    return this.mTemplate;
                else
                    return ShadowParent.Template;
			}
            set
            {
                mTemplate = value;
            }
		}

        private string TemplateVersion 
		{
			get 
			{
				if (this.Template != null)
					return Template.Id;
				else
					return string.Empty;
			}
		}

		public string Description 
		{
			get 
			{
                if (ShadowParent == null)
                    return this.mDescription;
                else
                    return ShadowParent.Description;
			}
			set
			{
				mDescription = value;
			}
		}

		public string FileName
		{
			get 
			{
				return mFileName;
			}
			set 
			{
                if (string.IsNullOrEmpty(value))
                    mFileName = string.Empty;
                else
				    mFileName = value;
			}
		}

		public string FileDir
		{
			get 
			{
				return mFileDir;
			}
			set 
			{
                if (string.IsNullOrEmpty(value))
                    mFileDir = string.Empty;
                else
				    mFileDir = value;
			}
		}

        public string FilePath
        {
            get
            {
                string filePath = string.Empty;
                if (string.IsNullOrEmpty(FileDir))
                    filePath = FileName;                
                else
                    try
                    {
                        filePath = Path.Combine(FileDir, FileName);
                    }
                    catch (System.Exception)
                    {
                        filePath = string.Empty;
                    }

                return filePath;
            }
        }

        /// <summary>
        /// Property, which lock original file on disk for other syncronized reading
        /// </summary>
        private FileStream LockAsFile
        {
            get
            { 
                return mLockAsFile;
            }
            set
            {
                mLockAsFile = value;
            }
        }

        /// <summary>
        /// method lock file on disk which current curve is stored in for OTHER syncronized reading
        /// This method does not lock curve for read or write access by others (no-syncronized readers and writers) 
        /// Only currentCurve .
        /// </summary>
        public string LockCreate()
        {
            string filePath = FilePath;

            if (string.IsNullOrEmpty(filePath))
                return string.Empty;                // locking cannot be performed
          
            // Any earlier lock is released first so that this handle can reopen the same file.
            if (this.LockAsFile != null)
            {
                LockAsFile.Close();
                LockAsFile = null;
            }

            try
            {
                // FileShare.None blocks other openers while this stream is held. Any failure is
                // ignored, so the path is returned even without a lock.
                LockAsFile = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.None);
            }
            catch (Exception)
            {
            }
            
            return filePath;
        }

        /// <summary>
        /// release lock of current curve - allow write access from others
        /// </summary>
        public bool LockRelease()
        {
            if (LockAsFile != null)
            {
               LockAsFile.Close();
               LockAsFile = null;
               return true;
            }
            return false;
        }

		public List<CurvePoint> Points
		{
			get 
			{
                // The lock covers only returning the reference. Callers still share the
                // unsynchronised list.
                lock (mPoints)
                {
                    return mPoints;
                }
			}
		}

		public bool ShowPoints
		{
			get 
			{
				return mShowPoints;
			}
			set 
			{
				mShowPoints = value;
			}
		}

        public bool ShowView
        {
            get
            {
                return mShowView;
            }
            set
            {
                mShowView = value;
            }
        }

        public Curve ShadowCurve
        {
            get
            {
                return mShadowCurve;
            }

            set
            {
                mShadowCurve = value;
            }
        }

        public Curve ShadowParent
        {
            get
            {
                return mShadowParent;
            }

            set
            {
                mShadowParent = value;
            }
        }

        public bool IsInterpolated 
		{
			get 
			{
				return mInterpolated;
			}
		}

        public string App
        {
            get 
            {
                if (ShadowParent == null)
                    return mApp;
                else
                    return ShadowParent.App;
            }
            set
            {
                mApp = value;
            }
        }
       
        public string Type
        {
            get
            {
                if (ShadowParent == null)
                    return mUserType;
                else
                    return ShadowParent.Type;
            }
        }

        public string TypeForSend
        {
            get
            {
                return mBinaryType;
            }
        }
        
        public string Format
        {
            get 
            {
                if (ShadowParent == null)
                    return mFormat;
                else
                    return ShadowParent.Format;
            }
            set
            {
                mFormat = value;
            }
        }

        public string TemplateName
        {
            get
            {
                if (ShadowParent == null)
                {
                    if (this.Template != null)
                    {
                        return this.Template.Name;
                    }
                    else
                    {
                        return string.Empty;
                    }
                }
                else
                {
                    return ShadowParent.TemplateName;
                }
            }
        }

        public string Version
        {
            // Extracted curves report the version read from the file. Other curves report the
            // template's Id.
            get 
            {
                if (ShadowParent == null)
                {
                    if (this.CreationMethod == CurveCreationMethod.ByExtraction)
                        return mVersion;
                    else
                        return TemplateVersion;
                }
                else
                    return ShadowParent.Version;
            }
            set
            {
                mVersion = value;
            }
        }

        public string ReadedVersion
        {
            get
            {
                if (string.IsNullOrEmpty(mVersion))
                    return string.Empty;
                else
                {
                    try
                    {
                        // Parsed using the current thread culture. Text that cannot be parsed
                        // gives an empty string.
                        double version = Convert.ToDouble(mVersion);
                        return version.ToString("F1");
                    }
                    catch (Exception)
                    {

                        return string.Empty;
                    }
                }
            }
        }

        public string Domain
        {
            get 
            {
                if (ShadowParent == null)
                    return mDomain;
                else
                    return ShadowParent.Domain;
            }
            set
            {
                mDomain = value;
            }
        }

        public int SubDomain
        {
            get
            {
                if (ShadowParent == null)
                    return mSubdomain;
                else
                    return ShadowParent.SubDomain;
            }
            set
            {
                mSubdomain = value;
            }
        }

        public bool Modified 
		{
            get
            {
                if (ShadowParent == null)
                    return mModified;
                else
                    return ShadowParent.Modified;
            }
            set
            {
                mModified = value;
            }
		}

        /// <summary>
        ///  is enough point to validate this curve by ICD?
        /// </summary>
        public bool IsValidPointsCount
        {
            get
            {
                if (this.Points.Count >= Curve.MinCurvePoints)
                    return true;
                else
                    return false;
            }
        }

        public ISaveCurveStrategy SaveStrategy 
		{
			get 
			{
				return mSaveStrategy;
			}
            set
            {
                mSaveStrategy = value;
            }
		}

        public bool IsUserCurve
        {
            get
            {
                return this.ShadowParent == null;
            }
        }

        public bool IsShadowCurve
        {
            get
            {
                return !IsUserCurve;
            }
        }

        public bool ContainsNaNValue
        {
            get
            {
                foreach (CurvePoint cp in this.Points)
                {
                    if (Double.IsNaN(cp.Y))
                        return true;
                }
                return false;
            }
        }

        public bool ContainsAllZeroValues
        {
            get
            {
                foreach (CurvePoint cp in this.Points)
                {
                    if (cp.Y != 0.0)
                        return false;
                }
                return true;
            }
        }

        public static Encoding Encoding_CrvFile
        {
        	get
        	{
                return Encoding.ASCII;
        	}
        }
        
		//methods ......

        /// <summary>
        /// Reads curve from current file defined by Curve.FileName
        /// </summary>
        /// <returns>
        /// 0 = ok;   1 = error
        /// negativ =  bad file structure 
        /// </returns>
		public int Read()
		{
			int  ret = 0;

			// check file extension
			string extension = Path.GetExtension(FileName);

            // set GREAT INVARIANT CULTURE settings
            CultureInfo_SetupTo(CultureInfo.InvariantCulture);

            // read by correct method
            if (string.Compare(extension, FILE_EXTENTION_CRV) == 0)
            {
                ret = ReadFromCRV();
            }
            else if (string.Compare(extension, FILE_EXTENTION_CSV) == 0)
            {
                ret = ReadFromCSV();
            }
            else
            {
                MessageBox.Show(LanguageResources.GetString("WrongFileExtension"));
                ret = -11;   // file has not correct extension
            }
			
            // set CurrentCulture settings back
            CultureInfo_Restore();

            // A curve with no matching template after reading counts as drawn by hand.
            if (this.Template == null)
            {
                this.CreationMethod = CurveCreationMethod.ByHand;
            }

            return ret;
		}

        /// <summary>
        /// store current culture info & set current thread CultureInfo to the specified culture info
        /// </summary>
        private void CultureInfo_SetupTo(CultureInfo cultureInfo)
        {
            if (cultureInfo == null)
                return;

            mArchivedCultureInfo = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = cultureInfo;
        }

        /// <summary>
        /// Restore current culture info (saved last time)
        /// </summary>
        private void CultureInfo_Restore()
        {
            if (mArchivedCultureInfo != null)
            {
                Thread.CurrentThread.CurrentCulture = mArchivedCultureInfo;
                mArchivedCultureInfo = null;
            }
        }

		 /// <summary>
		 /// reads to the file in format .crv (only IEEE format)
		 /// </summary>
        /// <returns>
        /// 0 = ok;   
        /// negativ =  bad file structure 
        ///       - 2  no filepath; 
        ///       - 3  bad checksum; 
        ///       - 4  Exception
        ///       - 10 bad file header structure
        /// </returns>
		private int ReadFromCRV()
		{
            string filePath;
            if(mFileDir == null)
                filePath =mFileName;
            else
                filePath = Path.Combine(mFileDir, mFileName);

			if(filePath == null)
            {
			    return -2; // no filepath
            }

            XML_CurveDefinitionItem curveDefinition = null;

            FileStream       FS = null;
            StreamReader     SR = null;
            BinaryReader     BR = null;

			try 
			{
                Encoding Endec = Encoding_CrvFile;

				FS = new FileStream(filePath, FileMode.Open, FileAccess.Read);
				SR = new StreamReader(FS, Endec);

                // init Curve members
                int headRet = ReadHeaderFromStream(SR);
                if (headRet != 0)
                {
                    return -10;
                }

                // The text reader may have buffered past the header, so the file is reopened for
                // exact byte positioning.
                SR.Close();
                FS.Close();

                FS = new FileStream(filePath, FileMode.Open, FileAccess.Read);
				BR = new BinaryReader(FS, Endec);

				// The binary reader starts from byte 0 again, because the text header pass has
				// already moved the stream.
				BR.BaseStream.Position = 0;

				// get Ctrl + Z possition (end of comments section)
				long binary_start = 0;
				// Scans forward from the start of the file. A 0x1A byte inside the text header
				// would end the scan early.
				binary_start  = GetCtrlZPossition(BR);			

				// The CRC covers everything from just after Ctrl+Z to two bytes before the end of
				// the file. If no Ctrl+Z is found, pos is -1 and the checked span starts at byte 0
				// as well.
				if(!IsCRCValid(BR, binary_start))
					return -3; // bad CRC

				BR.BaseStream.Position = binary_start;

                // The length field is read only to move the stream past it.
                Byte[] BA = BitConverter.GetBytes(BR.ReadInt32());
                // little endian <-> big endian
                if (!BitConverter.IsLittleEndian)
                    BA = CRC16Support.ReverseByteTable(BA);
                
                Int32 items_length =  BitConverter.ToInt32(BA, 0);

				// read the template name only now (template name in field III pad to fix template length, formula name next)
                BR.ReadBytes(TemplateNameFormated.Length * 2);
				
				// set correct template according version number
                if (this.SetTemplateMemberByVersion(mVersion) == 0)
                {
                    curveDefinition = this.Template.CurveDefinition;
                }                
                
                // read algorithm name only now (formula name in field III after template name)
                Byte[] codedFormulaName = BR.ReadBytes(FormulaName.Length * 2);
                FormulaName = Curve.ConvertFromByteArray(codedFormulaName);

				uint pointsCount = BR.ReadUInt32();

                // little endian <-> big endian
                Byte[] bytes = BitConverter.GetBytes(pointsCount);
                if (!BitConverter.IsLittleEndian)
                    bytes = CRC16Support.ReverseByteTable(bytes);
                pointsCount = BitConverter.ToUInt32(bytes, 0);

                double[] x_array = GetXCoordinatesFromTemplate(curveDefinition, pointsCount);

				// Each stored value is a raw 32-bit word converted by ConvertIEEEToDouble, not a
				// float reinterpretation.
				for(int i = 0; i < pointsCount; i++)
				{
					uint val = BR.ReadUInt32();
					
					double yPointValue = ConvertIEEEToDouble(val);
					CurvePoint newPoint = new CurvePoint(x_array[i], yPointValue, Convert.ToString(i));
					mPoints.Add(newPoint);

                    string tmpDbg = string.Format("; [{0}; {1}] --> [{2}; {3}];", x_array[i], yPointValue, newPoint.X, newPoint.Y);
                    System.Diagnostics.Debug.WriteLine(tmpDbg);
				}
			}
			catch(Exception)
			{
				// some read from stream error
				return -4;
			}
			finally
			{
				// close all file streams
				if(BR != null)
					BR.Close();
				if(FS != null)
					FS.Close();
                if (SR != null)
                    SR.Close();
			}
			
            // The source type is set only on full success. Any early return leaves it unchanged.
            mSourceType = CurveSourceType.CrvFile;
			return 0;
		}

        /// <summary>
        /// Get X coordinates from curveDefinition
        /// </summary>
        private double[] GetXCoordinatesFromTemplate(XML_CurveDefinitionItem curveDefinition, uint pointsCount)
        {
            // If there is no template definition every x stays 0.0. The sum of the range counts
            // must not exceed pointsCount, or the writes below run past the array.
            double[] x_array = new double[pointsCount];

            if (curveDefinition != null)
            {
                // Reset curves walk the ranges from last to first so that x_array stays in the
                // order in which the stored points are read.
                if (this.CharacteristicType == eCurveCharacteristicType.eReset)          //  i.e. template name starts "reset*"
                {
                    int item = 0;
                    for (int k = curveDefinition.Points.Ranges.Count - 1; k >= 0; k--)
                    {
                        Xml_RangeItem rangeItem = curveDefinition.Points.Ranges[k];

                        int xPointsCountInThisRange = (int)rangeItem.Value;
                        // Only the range whose start matches the last range's start loses one
                        // point, because the shared end point is written by the assignment after
                        // the loop. If two ranges share that start, both lose one.
                        if (rangeItem.Istart == curveDefinition.Points.Ranges[curveDefinition.Points.Ranges.Count - 1].Istart)
                            xPointsCountInThisRange--;                       // lastValue of template in range: (last range only ??) reduce by 1

                        // Integer count in the divisor: for example, Istart 10, Iend 2 and 4
                        // points gives a step of -2, so x runs 2, 0, -2, ... In reset curves
                        // Istart is above Iend, which makes the step negative, while the comment
                        // on x says the interval is high to low.
                        double x_step_in_ranges = (rangeItem.Istart - rangeItem.Iend) / xPointsCountInThisRange;
                        double x = rangeItem.Iend;                           // in reset curves is reverse to standard curves - x in interval <high .. low>
                        for (int i = 0; i < xPointsCountInThisRange; ++i)
                        {
                            x_array[item++] = x;
                            x += x_step_in_ranges;
                        }
                        // Writes the closing x without advancing item, so the next range
                        // overwrites it with its own first x. Only the closing x of the final
                        // range survives.
                        x_array[item] = x;
                    }
                }
                else                                                         // else curveCharacteristic is standard <low .. high>
                {
                    int item = 0;
                    foreach (Xml_RangeItem rangeItem in curveDefinition.Points.Ranges)
                    {
                        int xPointsCountInThisRange = (int)rangeItem.Value;
                        // The range whose Iend equals the last range's Iend yields one fewer
                        // stepped point, and its end x is written after the loop.
                        if (rangeItem.Iend == curveDefinition.Points.Ranges[curveDefinition.Points.Ranges.Count - 1].Iend)
                            xPointsCountInThisRange--;                       // lastValue of template in range: (last range only ??) reduce by 1

                        // For example, Istart 1, Iend 2 and Value 11 on the last range gives 10
                        // steps of 0.1, then x = 2.0 is written at the end.
                        double x_step_in_ranges = (rangeItem.Iend - rangeItem.Istart) / xPointsCountInThisRange;
                        double x = rangeItem.Istart;                           // standard curves - x in interval <low .. high>
                        for (int i = 0; i < xPointsCountInThisRange; ++i)
                        {
                            x_array[item++] = x;
                            x += x_step_in_ranges;
                        }
                        x_array[item] = x;
                    }
               }
            }
            return x_array;
        }

        public static byte[] ConvertToByteArray(string str)
        {
            UnicodeEncoding encoding = new System.Text.UnicodeEncoding();
            byte[] bytes;

            try
            {
                bytes = encoding.GetBytes(str);
            }
            catch (Exception)
            {
                // Return empty chars for template match fail
                bytes = new byte[str.Length];
            }
            return bytes;
        }


        public static string ConvertFromByteArray(byte[] stringAsBytes)
        {
            UnicodeEncoding encoding = new System.Text.UnicodeEncoding();

            string str;
            try
            {
                str = encoding.GetString(stringAsBytes);
            }
            catch (Exception)
            {
                // Return empty chars for template match fail
                str = new string(' ', stringAsBytes.Length);

            }
            return str;
        }
		
		/// <summary>
		/// Checks whether CRC of y-data (binary) equals CRC stored in CRV file
		/// </summary>
		/// <param name="BR">BytesReader of file</param>
		/// <param name="pos">Position of first byte behind Ctrl + Z</param>
		/// <returns>true: data are uncorrupted; false: data are corrupted</returns>
        private bool IsCRCValid(BinaryReader BR, long pos)
		{
			bool ret = true;
			// This reads up to the 2-byte CRC trailer, which leaves the reader positioned on it.
			byte[] binaryData = BR.ReadBytes((int)(BR.BaseStream.Length - 2 - pos));

			UInt16 CRCComputed = 0;
			
			CRCComputed = CRC16Support.GenerateCRC(binaryData);

			UInt16 CRCRead = BR.ReadUInt16();
            // little endian <-> big endian
            if (!BitConverter.IsLittleEndian)
            {
                // The stored CRC is little-endian, so it is reversed on big-endian hosts to match
                // the computed value.
                CRCRead =BitConverter.ToUInt16(
                    CRC16Support.ReverseByteTable(
                        BitConverter.GetBytes(CRCRead)), 0);
            }
            

			if(CRCComputed != CRCRead)
			{
				ret = false;
				MessageBox.Show(string.Format(LanguageResources.GetString("WrongChecksumCalculated"), CRCComputed.ToString(), CRCRead.ToString()));
			}

			return ret;
		}

		/// <summary>
		/// Parses Ctrl + Z char in BinaryReader
		/// </summary>
		/// <param name="BR">BinaryReader to be parsed</param>
		/// <returns>Index of first byte behind Ctrl + Z</returns>
		private long GetCtrlZPossition(BinaryReader BR)
		{
			byte CTRL_Z = 0x1A;
			byte read;

			do
			{
				try
				{
					read = BR.ReadByte();
				}
				catch(Exception)
				{
					// -1 tells the caller there is no Ctrl+Z. The caller's CRC check then covers
					// the file from its start.
					return -1;
				}

			}while(read != CTRL_Z);		

			return BR.BaseStream.Position;
		}
		
		/// <summary>
		/// reads to the file in format .csv
		/// </summary>
        /// <returns>
        /// 0 = ok;
        /// negativ =  bad file structure 
        ///        - 1  Curve not exist or bad file structure
        ///        - 10 bad header strutcture
        ///        - 20 not enough read x y points
        /// </returns>
		private int ReadFromCSV()
		{
			// file lock and stream open ...
			StreamReader SR = LockAndCreate_StreamReader();
			// There is no file path or the file cannot be opened, so reading cannot start.
			if (SR == null)
                return -1;   
						
			try
			{
                // get header information and fill Curve members (stream postion after first line of curve side with points)
                int readHeadRet = ReadHeaderFromStream(SR);

                if (readHeadRet != 0)
			    {
                    return -10;
			    }

                // read Template & Fill Curve template member
                XML_CurveDefinitionItem curveDefinition = null;
                // An empty version means a curve without a template. All x values then stay 0
                // unless the CSV lines carry x explicitly.
                if (string.IsNullOrEmpty(mVersion))
                {
                    mTemplate = null;
                }
                else if (this.SetTemplateMemberByVersion(mVersion) == 0)
                {
                    curveDefinition = this.Template.CurveDefinition;
                }

                // The count line follows the header directly. A non-numeric or negative value
                // throws here and yields -1.
                uint pointsCount = Convert.ToUInt32(SR.ReadLine());

                double[] x_array = GetXCoordinatesFromTemplate(curveDefinition, pointsCount);
                if (!ReadValuesFromCSV(SR, pointsCount, x_array))
                                        return -20;           // not enough read x y points
            }
			catch(Exception)
			{
                return -1;
			}

            mSourceType = CurveSourceType.CsvFile;
            return 0;
		}

        /// <summary>
        /// only locking for StreamReader
        /// </summary>
        private StreamReader LockAndCreate_StreamReader()
        {
            string filePath = string.Empty;
            
            // lock & use
            filePath = LockCreate();

            if (string.IsNullOrEmpty(filePath))
                return null;            // no lock available

            StreamReader SR;
                        
            // Reads through the exclusive lock stream when one was opened. Otherwise, if locking
            // failed, the file is opened normally.
            if (this.LockAsFile != null)
                SR = new StreamReader(LockAsFile);
            else
            {
                try
                {
                    SR = new System.IO.StreamReader(filePath);
                }
                catch (Exception)
                {
                    return null;
                }
            }
            
            return SR;
        }

        /// <summary>
        /// local function - read header from CSV file. 
        /// Side affect: Curve version, Curve name
        /// </summary>
        /// <returns>
        /// 0 = szuccess
        /// negtiv =  bad file structure 
        ///        - 1  bad parameters (null = StreamReader)
        ///        - 2  bad header strutcture
        /// </returns>
        private int ReadHeaderFromStream(StreamReader SR)
        {
            if(SR == null)
                return -1;
			
            try
			{
                #region csv string format settings...
                App = ReadLine(SR, SaveCurveCSV.APP);
                ReadLine(SR, SaveCurveCSV.TYPE);
                Format = ReadLine(SR, SaveCurveCSV.FORMAT);
                Model = ReadLine(SR, SaveCurveCSV.MODEL);
                Version = ReadLine(SR, SaveCurveCSV.VERSION);
                Domain = ReadLine(SR, SaveCurveCSV.DOMAIN);

                // A non-numeric subdomain throws, and the whole header is reported as malformed
                // (-2).
                SubDomain = Convert.ToInt32(ReadLine(SR, SaveCurveCSV.SUBDOMAIN));

                // reference
                Reference = ReadLine(SR, SaveCurveCSV.REFERENCE);
                // comment
                Description = ReadDescription(SR);
                // print name
                SR.ReadLine();

                // Reference doubles as the stored 32-character name. Characters beyond the first
                // 16 equal to the localized "Extracted" text mark the curve as extracted.
                NameLowHighFormated = Reference;



                // Extraction is preserved. Any other creation method becomes ByLoad after reading
                // a header.
                if(CreationMethod != Curve.CurveCreationMethod.ByExtraction)
                    CreationMethod = CurveCreationMethod.ByLoad;
                #endregion
            }
			catch(Exception)
			{
                return -2;    // bad header strutcture
			}
			
			return 0;
        }

        /// <summary>
        /// Read the line from the stream and check if it contains correct label right side value
        /// (instety of all this stuff - in can use xml or some else in future...)
        /// </summary>
        /// <param name="SR">StreamReader to read</param>
        /// <param name="label">label right of this label is expected</param>
        /// <returns>read from line right of the label</returns>
        private string ReadLine(StreamReader SR, string label)
        {
            // Expects "LABEL: value". Only the first colon splits, so values may contain colons.
            // The label is compared with a colon appended after trimming.
            string read = SR.ReadLine();

            char[] separator = new char[]{':'};
            string[] split =  read.Split(separator, 2);

            if(split.Length < 2)
                throw new Exception("Label has been not found. Required a '" + label + "' one.");

            if(label.Trim().CompareTo(split[0].Trim() + ":") != 0)
                throw new Exception(string.Format("Label doesn't match to the required one. Found '{0}', required '{1}'.", split[0].Trim(), label));

            return split[1].Trim();
        }

        /// <summary>
        /// Read comment from the 'Description' section
        /// </summary>
        private string ReadDescription(StreamReader SR)
        {
            // read desctiption section till Ctrl+Z found, or stream ends
            string descr = string.Empty;
            // Reads one character at a time up to Ctrl+Z, so the point count line starts right
            // after it.
            while(SR.EndOfStream == false)
            {
                int read =  SR.Read();
                char c = Convert.ToChar(read);
                if(c.Equals(System.Convert.ToChar(SaveCurveCSV.CONTROL_Z)))
                    break;
                descr += Convert.ToChar(read).ToString();
            }
                    
            // remove linefeed and new line chars from the end if exist
            if(descr.Length > 0)
            {
                // cut chars from the end
                while(string.IsNullOrEmpty(descr) == false && 
                      (descr[descr.Length - 1].CompareTo('\n') == 0 || 
                       descr[descr.Length - 1].CompareTo('\r') == 0))
                {
                    descr = descr.Substring(0, descr.Length - 1);
                }
                
                // remove 'Description' text from the begining
                if(descr.Length > SaveCurveCSV.DESCRIPTION.Length &&
                   descr.Substring(0, SaveCurveCSV.DESCRIPTION.Length).CompareTo(SaveCurveCSV.DESCRIPTION) == 0)
                {
                    descr = descr.Substring(SaveCurveCSV.DESCRIPTION.Length);
                }
                else
                {
                    descr = string.Empty;
                }
            }            

            return descr;
        }

        public int SetTemplateMemberByVersion(string version)
        {
            return SetTemplateMemberBySelection(version, false);
        }

        public int SetTemplateMemberByName(string name)
        {
            return SetTemplateMemberBySelection(name, true);
        }

        /// <summary>
        /// Side affect: Curve.Template member changed
        /// </summary>
        /// <param name="value">template name or version</param>
        /// <returns>
        /// 0 = ok;
        ///  - 1 value is empty
        ///  - 2 no template adapter
        ///  - 3 no template found by name
        ///  - 4 no template found by version
        /// </returns>
        private int SetTemplateMemberBySelection(string value, bool isName)
        {
            // default
            this.Template = null;

            // posibility to use User curvens without templates!
            if (string.IsNullOrEmpty(value))
            {
                return -1;
            }

            TemplateAdapter_MultiLang tmpAdapter = Document.TemplateAdapter;
            if (tmpAdapter == null)
                return -2;

            int ret = -3;
                // The returned code tells a name lookup failure (-3) from a version lookup failure
                // (-4).
                if (isName)
                {
                    this.Template = tmpAdapter.GetTemplateByName(value);
                    ret = -3;
                }
                else
                {
                    this.Template = tmpAdapter.GetTemplateByVersion(value);
                    ret = -4;
                }
                if (this.Template != null)
                {
                    ret = 0;
                }
                return ret;

        }
		
		/// <summary>
		/// Reads whole binary section of CSV file into mPoints
		/// </summary>
		/// <param name="SR">SR New points are read from</param>
        /// <param name="pointsCount">expected number of points</param>
        /// <param name="xarray">X coordinates of curve points</param>
        private bool ReadValuesFromCSV(StreamReader SR, uint pointsCount, double[] xarray)
        {
            if (SR == null)
                return false;

            // The invariant list separator is ",", so this split does not depend on the user's
            // regional settings.
            string[] delimiter = new string[] { CultureInfo.InvariantCulture.TextInfo.ListSeparator };
            uint pointNum = 1;
            while (SR.Peek() >= 0)
            {
                string[] xy = SR.ReadLine().Split(delimiter, StringSplitOptions.RemoveEmptyEntries);

                // read from curve file
                double x, y;
                if (xy.Length > 1)
                {
                        x = Convert.ToDouble(xy[0]);
                        y = Convert.ToDouble(xy[1]);
                }
                else
                {
                    // A line with one field is a raw point value. Its x comes from the template:
                    // because pointsCount falls by one for each line, xarray.Length - pointsCount
                    // walks the array 0, 1, 2, and so on.
                    x = xarray[xarray.Length - pointsCount];
                    y = ConvertIEEEToDouble(Convert.ToUInt32(xy[0]));
                }

                 CurvePoint newPoint = new CurvePoint(x, y, Convert.ToString(pointNum++));
                 mPoints.Add(newPoint);
                 // pointsCount is unsigned. If there are more lines than expected it wraps past
                 // zero and the final check fails, and the xarray index above goes out of range.
                 pointsCount -= 1;                                                        // default points ==> x coordinates are parsed from template

             }
             // Success only when exactly the expected number of lines was read. Fewer or more
             // lines return false, but the points already added stay in mPoints.
             if (pointsCount == 0)
             {
                 return true;
             }
             else
             {
                 return false;
             }
        }

		/// <summary>
		/// Converts number from IEEE float notation back to double
		/// format
		/// </summary>
		/// <param name="ieeeValue">number in IEEE float notation</param>
		/// <returns>double number</returns>
		private double ConvertIEEEToDouble(uint ieeeValue)
		{
			double real_value = 0;
			
            uint TICKS_IN_ONE_MS = 0x7FFFFFFF;

            // little endian <-> big endian
            Byte[] bytes = BitConverter.GetBytes(ieeeValue);
            if (!BitConverter.IsLittleEndian)
                bytes = CRC16Support.ReverseByteTable(bytes);
            ieeeValue = BitConverter.ToUInt32(bytes, 0);

            // compute result
            if (ieeeValue == 0)
            {
                // A raw zero is read as an infinite time rather than triggering a division by
                // zero.
                real_value = Double.PositiveInfinity;
            }
            else
            {
                // Integer division: TICKS_IN_ONE_MS / ieeeValue truncates before dividing by 1000,
                // so the result steps in whole units of 0.001. For example, a raw value of 1000000
                // gives 2147 / 1000 = 2.147.
                real_value = TICKS_IN_ONE_MS / ieeeValue / 1000d;
            }
            

			return real_value;
		}
		
        /// <summary>
        /// Save curve - store to file and set Curve.IsMoified==false 
        /// </summary>
        /// <returns>
        /// 0 = ok;   
        /// negativ =  error 
        ///       - 1  no save strategy
        /// </returns>
        public int Save()
	    {
            // some error
            if (mSaveStrategy == null)
                return -1;

            // set GREAT INVARIANT CULTURE settings
            CultureInfo_SetupTo(CultureInfo.InvariantCulture);
          
            // store via method in CrvFile or CsvFile
	        int ret = mSaveStrategy.SaveCurve(this);

            // set CurrentCulture settings back
            CultureInfo_Restore();
	        
            return ret;
	    }

        /// <summary>
        /// see overlap check
        /// </summary>
        public bool IsInterpolationPossible
        {
            get
            {
                if (Template != null && this.IsValidPointsCount)
                {
                    return true;
                }
                else
                {
                    // Also clears the interpolated flag as a side effect of reading the property.
                    return mInterpolated = false;
                }
            }
        }

        /// <summary>
        /// function to resolve a tridiagonal system by using backward elimination algorithm
        /// </summary>
        private void solveTridiag(double[] sub, double[] diag, double[] sup, ref double[] b, int n)
        {
            /* create the factorization part */
            for (int i = 2; i <= n; i++)
            {
                sub[i] = sub[i] / diag[i - 1];
                diag[i] = diag[i] - sub[i] * sup[i - 1];
                b[i] = b[i] - sub[i] * b[i - 1];
            }

            b[n] = b[n] / diag[n];
            /* create the back substitution part */
            for (int i = (n - 1); i >= 1; i--)
            {
                b[i] = (b[i] - sup[i] * b[i + 1]) / diag[i];
            }
        } /* function solveTridiag */

        /// <summary>
        /// interpolation (linear) of curve points over the template ranges
        /// </summary>
        public int Interpolate()
        {
            int ret_code = 0;
            if (IsInterpolationPossible)
            {
                switch (this.CharacteristicType)
                {
                    case  eCurveCharacteristicType.eOperate:
                        InterpolateOperate();
                        mInterpolated = true;
                        break;
                    case  eCurveCharacteristicType.eReset:
                        InterpolateReset();
                        mInterpolated = true;
                        break;
                    default:
                        mInterpolated = false;
                        ret_code = -1;
                        break;
                }
            }
            return ret_code;
        }

        private void InterpolateOperate()
        {
            XML_CurveDefinitionItem curveDefinition = this.Template.CurveDefinition;

            bool removedCurvePointAtFirstPosition = false;
            // A leading infinite point (raw value 0) is dropped before the slopes are computed and
            // then restored as +Infinity at the template's first x.
            if (double.IsInfinity(this.Points[0].Y))
            {
                this.Points.Remove(this.Points[0]);
                removedCurvePointAtFirstPosition = true;
            }

            int origCountOfCurvePoints = this.Points.Count;
            // X & Y coordinates of input curve source points
            double[] originalY = new double[origCountOfCurvePoints];
            double[] originalX = new double[origCountOfCurvePoints];

            int index = 0;
            foreach (CurvePoint cp in Points)
            {
                originalY[index] = cp.Y;
                originalX[index] = cp.X;
                index++;
            }

            // slopes - m = Derivate[m] = (y_i+1 - y_i) / (x_i+1 - x_i)
            double[] m = new double[origCountOfCurvePoints];
            // With two points or fewer all slopes stay 0, so every output holds a constant y.
            if (origCountOfCurvePoints > 2) // one edge only exists in array - could not be computed
            {
                for (int i = 0; i < origCountOfCurvePoints - 1; i++)
                {
                    m[i] = (originalY[i + 1] - originalY[i]) / 
                           (originalX[i + 1] - originalX[i]);
                }
                // The last slope is 0, so extrapolating past the final source point keeps its y.
                m[origCountOfCurvePoints - 1] = 0;     // curve last item have no m (derivate) - set to 0
            }

            int xy_out_i = 0;

            this.Points.Clear();

            double y = 0;
            double m_incrementor = 0d;
            double x = 0;

            foreach (Xml_RangeItem rangeItem in curveDefinition.Points.Ranges)
            {
                int xPointsCountInThisRange = (int)rangeItem.Value;
                if (rangeItem.Iend == curveDefinition.Points.Ranges[curveDefinition.Points.Ranges.Count - 1].Iend)
                    xPointsCountInThisRange--;                       // lastValue of template in range: (last range only ??) reduce by 1

                double x_step_in_ranges = (rangeItem.Iend - rangeItem.Istart) / xPointsCountInThisRange;

                // for the case, if the first pnt. of characteristic should be 0 => cause infinity at
                // KCEGC and FennoZa P18x
                x = rangeItem.Istart;

                int j = 0;
                int x_dataset_increment = 0;
                if (rangeItem.Istart == curveDefinition.Points.Ranges[0].Istart)             // == KEE1 - the first value in template always
                {
                    // add 1st curve point of operate point graph
                    if (removedCurvePointAtFirstPosition)
                    {
                        y = Double.PositiveInfinity;
                    }
                    else
                    {
                        // Moves j forward while the next source x is below the target, stopping
                        // two before the end so that j+1 stays in range.
                        if (originalX[j] < x)
                        { 
                            if(j + 2 < origCountOfCurvePoints)                    // must not pick one before last x element - so 2 elements lookup must be OK
                                for(; (j + 2) < origCountOfCurvePoints && originalX[j + 1] < x; j++);
                        }

                        if (j + 1 < origCountOfCurvePoints)
                        {
                            if (originalX[j + 1] < x)                     // last element may pick x behind
                                x_dataset_increment = 1;
                        }

                        m_incrementor = x - originalX[j];
                        y = originalY[j + x_dataset_increment] + m[j + x_dataset_increment] * m_incrementor;
                    }
                    this.Points.Add(new CurvePoint(x, y, xy_out_i++));
                }
                j = 0;
                // j restarts at 0 for every range, so each range searches the source points from
                // the beginning.
                for (int i = 0; i < xPointsCountInThisRange; ++i)
                {
                    // Steps before adding, so the range's Istart is emitted only for the first
                    // range, and each range ends exactly at its Iend.
                    x += x_step_in_ranges;
                    if (originalX[j] < x)
                    {
                        if(j + 2 < origCountOfCurvePoints)                    // must not pick one before last x element - so 2 elements lookup must be OK
                            for (; (j + 2) < origCountOfCurvePoints && originalX[j + 1] < x; j++);
                    }

                    if (j + 1 < origCountOfCurvePoints)
                    {
                        if (originalX[j + 1] < x)                    
                            x_dataset_increment = 1;                      // last element may pick x behind
                    }

                    m_incrementor = x - originalX[j];                // m = k * (x-a) ... behind of pole
                    y = originalY[j + x_dataset_increment] + m[j + x_dataset_increment] * m_incrementor;
                    this.Points.Add(new CurvePoint(x, y, xy_out_i++));
                }
            }


            PointsDebugPrint("Curve.Points list (before sort):");
            // Sorting relies on CurvePoint's comparison to put the output into template order.
            this.Points.Sort();
            PointsDebugPrint("Curve.Points list (after sort):");
        }

        private void PointsDebugPrint(string dbgMsg)
        {
            int u = 0;

            #region debug print
            foreach (CurvePoint cp in this.Points)
            {
                string tmpDbg = string.Format("{0}:\t[{1};\t{2}];", u++, cp.X, cp.Y);

                System.Diagnostics.Debug.WriteLine(tmpDbg);
            }
            #endregion
        }

        private void InterpolateReset()
        {
            XML_CurveDefinitionItem curveDefinition = this.Template.CurveDefinition;

            // if last curvePoint of reset curve = Infinity than erase it
            CurvePoint last = Points[Points.Count - 1];
            // For reset curves the trailing infinite point is dropped and is not restored.
            if (double.IsInfinity(last.Y))
            {
                this.Points.Remove(last);
            }

            int origCountOfCurvePoints = this.Points.Count;
            // X & Y coordinates of input curve source points
            double[] originalY = new double[origCountOfCurvePoints];
            double[] originalX = new double[origCountOfCurvePoints];

            int index = 0;
            foreach (CurvePoint cp in Points)
            {
                originalY[index] = cp.Y;
                originalX[index] = cp.X;
                index++;
            }

            // slopes - m = Derivate[m] = (y_i+1 - y_i) / (x_i+1 - x_i)
            double[] m = new double[origCountOfCurvePoints];
            if (origCountOfCurvePoints > 2) // one edge only exists in array - could not be computed
            {
                for (int i = 0; i < origCountOfCurvePoints - 1; i++)
                {
                    m[i] = (originalY[i + 1] - originalY[i]) /
                           (originalX[i + 1] - originalX[i]);
                }
                // The last slope repeats the one before it, so the curve is extrapolated linearly
                // beyond the final point.
                m[origCountOfCurvePoints - 1] = m[origCountOfCurvePoints -2 ];     // curve last item have no m (derivate) - create from last m value
            }
            int xy_out_i = 0;

            this.Points.Clear();

            double y = 0;
            double m_incrementor = 0d;
            double x = 0;

            for (int k = curveDefinition.Points.Ranges.Count - 1; k >= 0; k--)
            {
                Xml_RangeItem rangeItem = curveDefinition.Points.Ranges[k];

                int xPointsCountInThisRange = (int)rangeItem.Value;
                if (rangeItem.Istart == curveDefinition.Points.Ranges[curveDefinition.Points.Ranges.Count - 1].Istart)
                    xPointsCountInThisRange--;                       // lastValue of template in range: (last range only ??) reduce by 1

                double x_step_in_ranges = (rangeItem.Istart - rangeItem.Iend) / xPointsCountInThisRange;
                
                x = rangeItem.Iend;                           // in reset curves is reverse to standard curves - x in interval <high .. low>

                int j = 0;
                for (int i = 0; i < xPointsCountInThisRange; ++i)
                {
                    if (originalX[j] < x)
                    {
                        if (j + 2 <  origCountOfCurvePoints)                    // must not pick one before last x element - so 2 elements lookup must be OK
                            for (; (j + 2) < origCountOfCurvePoints && originalX[j + 1] < x; j++);
                    }

                    m_incrementor = x - originalX[j];                // m = k * (x-a) ... behind of pole

                    // Targets below the first source x are clamped to the first y rather than
                    // extrapolated.
                    if (j == 0 && originalX[0] > x)                          // if proper source curve but ratio had set to 100% or 1 over High set value
                    {
                        y = originalY[0];                 // value cannot be higher than the higher curve point
                    }
                    else
                    {
                        y = originalY[j] + m[j] * m_incrementor;
                    }

                    this.Points.Add(new CurvePoint(x, y, xy_out_i++));

                    // Steps after adding, so each range emits its Iend first and then moves down.
                    // The first range also adds its Istart after the loop.
                    x += x_step_in_ranges;
                }
                if (rangeItem.Istart == curveDefinition.Points.Ranges[0].Istart)             // == KEE1 - the first value in template always
                {
                    // last x == x_range.end == x_template.end
                    if (originalX[j] < x)
                    {
                        if (j + 2 < origCountOfCurvePoints)                    // must not pick one before last x element - so 2 elements lookup must be OK
                            for (; (j + 2) < origCountOfCurvePoints && originalX[j + 1] < x; j++) ;
                    }

                    m_incrementor = x - originalX[j];                // m = k * (x-a) ... behind of pole
                    if (j == 0 && originalX[0] > x)                          // if proper source curve but ratio had set to 100% or 1 over High set value
                    {
                        y = originalY[0];                 // value cannot be higher than the higher curve point
                    }
                    else
                    {
                        y = originalY[j] + m[j] * m_incrementor;
                    }
                    this.Points.Add(new CurvePoint(x, y, xy_out_i++));
                }
            }

            PointsDebugPrint("Curve.Points list (before sort):");

            this.Points.Sort();

            PointsDebugPrint("Curve.Points list (after sort):");
        }

        private void Interpolate3()
        {
            int origCountOfCurvePoints = this.Points.Count;
            // X & Y coordinates of input curve source points
            double[] originalY = new double[origCountOfCurvePoints];
            double[] originalX = new double[origCountOfCurvePoints];

            int index = 0;
            foreach (CurvePoint cp in Points)
            {
                originalY[index] = cp.Y;
                originalX[index] = cp.X;
                index++;
            }

            int n_out = 255;
            // Divides 255 outputs across the source gaps. With 4 points, 85 per gap and a
            // remainder of 0. A single point divides by zero here.
            int xyDataset = n_out / (origCountOfCurvePoints - 1);
            int xyDataset_remain = n_out % (origCountOfCurvePoints - 1);

            if (origCountOfCurvePoints > 1) // if cnt == 1 is NOT a "operate" curve (if cnt was up to 3 it is not operate also)
            {
                //  interpolate a value at X using a spline curve 

                double[] secondDerivate = new double[origCountOfCurvePoints];                  // turning point

                double[] d = new double[origCountOfCurvePoints];

                double x10;
                double x21;
                double x20;
                double x_remainder;

                // precalculate differences and determine curvens nature
                for (int i = 1; i < origCountOfCurvePoints; i++)
                    d[i] = originalX[i] - originalX[i - 1];

                if (origCountOfCurvePoints > 2) //
                {                                           // one edge only exists in array - could not be computed
                    // create tridiagonal equations 
                    //(candidat for replacement by any standard matrix system)
                    double[] k1 = new double[origCountOfCurvePoints - 1];
                    double[] k2 = new double[origCountOfCurvePoints - 1];
                    double[] k3 = new double[origCountOfCurvePoints - 1];

                    for (int i = 1; i < origCountOfCurvePoints - 1; i++)
                    {
                        k2[i] = (d[i] + d[i + 1]) / 3.0;       // diagonal
                        k3[i] = d[i + 1] / 6.0;                        // first sub-diagonal
                        k1[i] = d[i] / 6.0;                            // second sub-diagonal
                        secondDerivate[i] = ((originalY[i + 1] - originalY[i]) / d[i + 1] - (originalY[i] - originalY[i - 1]) / d[i]);  // result value
                    }
                    // Solves the interior equations 1..n-2, so the two endpoint second derivatives
                    // keep their 0 default.
                    solveTridiag(k1, k2, k3, ref secondDerivate, origCountOfCurvePoints - 2);
                }

                int i_out = 1;
                this.Points.Clear();
                this.Points.Add(new CurvePoint(originalX[0], originalY[0], ( i_out++ )));     // add the first element after point Istart in template 0

                for (int i = 1; i <= origCountOfCurvePoints - 1; i++)
                { 
                    int k;
                    // The first remainder gaps each get one extra output so that the total is
                    // exactly 255.
                    if(false == xyDataset_remain.Equals(0))
                    {
                        k = xyDataset + 1;
                        xyDataset_remain--;
                    }
                    else
                        k = xyDataset;

                    for (int j = 1; j <= k; j++)
                    {
                        x10 = d[i] * j / k;                          // upper triangle (left part of (upper triangle))
                        x21 = d[i] - x10;                            // right part of upper triangle 
                        // This is the cubic spline value at x10 along the gap, using the second
                        // derivatives from the tridiagonal solve. The end derivatives stay 0,
                        // giving a natural spline.
                        x_remainder = ((-secondDerivate[i - 1] / 6.0 * (x21 + d[i]) * x10 + originalY[i - 1]) * x21 + (-secondDerivate[i] / 6.0 * (x10 + d[i]) * x21 + originalY[i]) * x10) / d[i];
                        x20 = originalX[i - 1] + x10;                // new X value
                        
                        this.Points.Add(new CurvePoint(x20, x_remainder, (i_out++)));
                    }
                }

                this.Points.Sort();
                
            }

        }
	}
}
