/*
 * Calls a few wrappers from the wireless LAN, second transfer protocol and utility groups, and
 * prints each return code along with any text the call wrote into its StringBuilder.
 */
using System;
using System.IO;
using System.Text;
using Syrivo.CommLib;

// A few calls across the library, each printed with what it returned.
var mac = new StringBuilder(32);
Console.WriteLine($"btWLANOpen          -> {Wlan.btWLANOpen()}");
// Interpolation holes run left to right, so the call fills mac before mac is printed.
Console.WriteLine($"btWLANGetMacAddr    -> {Wlan.btWLANGetMacAddr(mac)} \"{mac}\"");
Console.WriteLine($"btWLANClose         -> {Wlan.btWLANClose()}");

var ip = new StringBuilder(32);
Console.WriteLine($"btSetHostIPaddr     -> {KProtocol2.btSetHostIPaddr(new StringBuilder("127.0.0.1"))}");
Console.WriteLine($"btGetHostIPaddr     -> {KProtocol2.btGetHostIPaddr(ip)} \"{ip}\"");

string local = Path.Combine(Path.GetTempPath(), "example.txt");
File.WriteAllText(local, "sent by the example\n");
Console.WriteLine($"btComm2Connect      -> {KProtocol2.btComm2Connect(1000)}");
// The temp file written above gives the put a real local source, between the connect and the
// disconnect.
Console.WriteLine($"btComm2PutFile      -> {KProtocol2.btComm2PutFile(new StringBuilder(local), new StringBuilder("example.txt"), 1000)}");
Console.WriteLine($"btComm2Disconnect   -> {KProtocol2.btComm2Disconnect(1000)}");

var version = new StringBuilder(32);
// The version builder is passed by ref, so the call can replace it before it is printed.
Console.WriteLine($"btGetCommLibWrapVersion -> {Utility.btGetCommLibWrapVersion(ref version)} \"{version}\"");
