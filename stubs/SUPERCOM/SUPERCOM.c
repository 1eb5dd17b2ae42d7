/* Stand-in for the serial communication library SUPERCOM.DLL (third-party, licensed, not served)
   that 096 SyvaLin's SuperCom class imports. Its licence check stays in force: this stand-in
   accepts no key, so ComLicense refuses the code's placeholder key and the library stays
   unlicensed; a port's configuration can then be neither set nor read (FALSE). (SyvaLin checks
   that the COM port exists before it opens it, so no other call of the library, nor of its
   protocol libraries, is reached.) */

typedef unsigned char BOOLB;   /* the library's byte-sized TRUE/FALSE */

/* No key is known to this stand-in: every key is refused. */
int ComLicense(const char *key)
{
    return 0;
}

BOOLB ComGetSetConfig(int com, void *config)
{
    return 0;
}
