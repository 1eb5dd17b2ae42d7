/*
 * Stores the connection proxy it is constructed with in a private field and exposes nothing else.
 */
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Courier
{
    class ACyberSecurityControlBase
    {
        public ACyberSecurityControlBase(IConnectionProxy pConnection)
        {
            this.m_pConnection = pConnection;
        }

        IConnectionProxy m_pConnection;
    };
}
