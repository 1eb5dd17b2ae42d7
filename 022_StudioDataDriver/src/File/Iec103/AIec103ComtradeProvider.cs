/*
 * Converts a recorded file to COMTRADE output through the native IEC 103 library. Each non-null
 * path string is converted with Module1.ToAnsiString, and a null argument becomes a null pointer.
 * The data-file type, COMTRADE type and language codes pass through unchanged, and the native
 * return code goes back to the caller.
 */
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
  public class AIec103ComtradeProvider
  {
    /// <summary>
    /// The constructor is private, so the class is used only through its static method.
    /// </summary>
    private AIec103ComtradeProvider()
    {
    }

    public static unsafe int Convert(string inputSfdFilename, string outputComtradeFilename, string dmodDirectoryPath, int iDATfileType, int iCOMTRADEtype, int iLanguage)
    {
      sbyte* szSFDfilename, szCTMFGfilename, szDMODpath;
      if (inputSfdFilename == null)
        szSFDfilename = null;
      else
        szSFDfilename = Module1.ToAnsiString(inputSfdFilename);
      if (outputComtradeFilename == null)
        szCTMFGfilename = null;
      else
        szCTMFGfilename = Module1.ToAnsiString(outputComtradeFilename);
      if (dmodDirectoryPath == null)
        szDMODpath = null;
      else
        szDMODpath = Module1.ToAnsiString(dmodDirectoryPath);
      int iRetVal = AIec103FileDll.Iec103Convert2Comtrade(szSFDfilename, szCTMFGfilename, szDMODpath, iDATfileType, iCOMTRADEtype, iLanguage);
      Module1.FreeAnsiString(szSFDfilename);
      Module1.FreeAnsiString(szCTMFGfilename);
      return iRetVal;
    }
    
  }
}
