/* Stand-in for the Windows networking library mpr.dll (connections to network shares) of 009 and 119:
   there is no Windows network here, so every share answers as one that can't be reached and no local
   name is redirected to a share. Strings are UTF-16, as the callers pass them. */

/* Connecting to a share: ERROR_BAD_NETPATH (53), the network path was not found. */
int WNetAddConnection2(void *netResource, const unsigned short *password, const unsigned short *userName, int flags)
{
    return 53;
}

/* Ending a connection: ERROR_NOT_CONNECTED (2250), none was made. */
int WNetCancelConnection2(const unsigned short *name, int flags, int force)
{
    return 2250;
}

/* The share a local name ("Z:") is redirected to: ERROR_NOT_CONNECTED (2250), none is. */
int WNetGetConnection(const unsigned short *localName, unsigned short *remoteName, int *length)
{
    return 2250;
}
