/*
 * Prints the local host name, then resolves it through DNS and prints each returned address.
 */
using System;
using System.Net;

class MainApp
{
  public static void Main()
  {
    string hostName = Dns.GetHostName();
    Console.WriteLine("hostname = {0}", hostName);
    IPHostEntry hostEntry = Dns.GetHostByName(hostName);
    Array addresses = hostEntry.AddressList;
    System.Collections.IEnumerator myEnumerator = addresses.GetEnumerator();
    while (myEnumerator.MoveNext())
    {
      // The cast is needed because the untyped Array yields object.
      IPAddress ip = (IPAddress)myEnumerator.Current;
      Console.WriteLine("Address: {0}", ip);
    }    
  }
}
