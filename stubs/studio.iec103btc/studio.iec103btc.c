/* Stand-in for the native BTC library studio.iec103btc.dll (022's AIec103BtcDll, 060's BTC to
   binary converter). A BTC file, the data model a new one is made from and the device's binary
   form are formats of the maker that the code base doesn't describe: both calls fail as for a
   file the library can't read (IEC103_ERR_INVALID_FILE, as in 103's Parameters), the conversion
   counting that one error. */
#define IEC103_ERR_INVALID_FILE -11

int Iec103BtcCreate(const char *strModelFileName, const char *outFileName)
{
    return IEC103_ERR_INVALID_FILE;
}

int Iec103BtcConvertBtcToBin(const char *szSrcPath, const char *destinationPath, int *errorCount)
{
    if (errorCount != 0) *errorCount = 1;
    return IEC103_ERR_INVALID_FILE;
}
