/*
 * Lists serial port names from SerialPort.GetPortNames, sorted with the default string comparer,
 * so "COM10" comes before "COM2".
 */
using System.Collections.Generic;
using System.IO.Ports;

namespace VelraBex.Common.Utils
{
    public class SerialHelper
    {
        public static List<string> GetPortNames()
        {
            var portsList = new List<string>(SerialPort.GetPortNames());
            portsList.Sort();
            return portsList;
        }
    }
}
