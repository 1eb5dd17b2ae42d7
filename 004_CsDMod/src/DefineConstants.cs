using System;

/// <summary>
/// define constants
/// </summary>
internal static class DefineConstants
{
    /* standard DMI */
    /// <summary>
    /// index for basis DMI
    /// </summary>
    public const string sz_INIT_BASISDMI = "000";	/* index for basis DMI */

    /* CSdmod functions return codes */
    public const  Int32 BINFILE_OK					= 0;
    /// <summary>
    /// Error codes are negative and success is 0, so callers can test for a result below zero.
    /// </summary>
    public const  Int32 BINFILE_ERR_OPENFILE		= (-1);
    public const  Int32 BINFILE_ERR_CHECKSUM		= (-2);
    public const  Int32 BINFILE_ERR_MEMORY			= (-3);
    public const  Int32 BINFILE_ERR_FORMAT			= (-4);
    public const  Int32 BINFILE_ERR_NOTSUPPORTED	= (-5);
    public const  Int32 BINFILE_NOCHECKSUM			= (-6);


    /// <summary>
    /// Standard string length, in characters.
    /// </summary>
    public const int STDTEXTLEN = 256;          /* Standardstringlaenge */
}
