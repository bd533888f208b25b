/*
 * Picks a serial port number from the ports the system reports, preferring the requested one.
 */
using System;
using System.Collections;
using System.IO.Ports;

namespace TalbeNia.Shared.IO
{
    public class SerialPortUtility
    {
        /// <summary>
        /// Returns port when some port name maps to that number, 0 when no ports exist, and
        /// otherwise the number of the first name after sorting. The sort compares names as
        /// strings. With COM3 and COM10 and a request for 5 the result is 10, because COM10 sorts
        /// first.
        /// </summary>
        public static int GetValidPort( int port )
        {
            int myPort = 0; 

            string[] totalPorts = SerialPort.GetPortNames();

            if (totalPorts.Length == 0)
            {
                return myPort; 
            }

            bool isValidPortExist = false; 
            foreach (string name in totalPorts)
            {
                int thisPort = StringConvert.ExtractValidPortNum(name);
                if (thisPort == port)
                {
                    myPort = port;
                    isValidPortExist = true;
                }
            }

            if (!isValidPortExist)
            {
                ArrayList sortedPort = new ArrayList();
                    
                foreach (string portName in totalPorts)
                    sortedPort.Add(portName);
                
                sortedPort.Sort();
                String[] localSortedPorts = (string[])sortedPort.ToArray(typeof(string));
                myPort = StringConvert.ExtractValidPortNum(localSortedPorts[0]); 
            }

            return myPort;
        }
    }
}
