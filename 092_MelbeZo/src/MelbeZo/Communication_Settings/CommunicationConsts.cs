/*
 * Holds default timings in milliseconds and a COM port number of zero, plus enums for the three
 * physical interfaces and the two transport kinds.
 */
namespace MelbeZo.Communication_Settings
{
    public static class CommunicationConsts
    {
        public const int DFLT_POLL_TIMER_INTERVAL = 2000; // In Milliseconds
        public const int DFLT_TRIP_LATCH_INTERVAL = 1000; // In Milliseconds
        public const byte DUMMY_COM_PORT_NO = 0;
        public const short PING_TIMEOUT = 1000; // In Milliseconds 
    }

    public enum CommunicationScheme
    {
        FRONT_SERIAL = 0,
        REAR_SERIAL = 1,
        ETHERNET = 2,
    }

    public enum CommunicationType
    {
        SERIAL,
        ETHERNET,
    }
}
