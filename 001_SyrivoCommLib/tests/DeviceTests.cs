/*
 * Tests the SNMP, USB, utility and wireless-LAN wrappers. It compares what they report with files
 * under the Far folder and with the host's own network interfaces in /sys/class/net.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using Xunit;
using static Syrivo.CommLib.Tests.StandIn;

namespace Syrivo.CommLib.Tests
{
    public class DeviceTests
    {
        /// <summary>
        /// Takes the non-loopback interface whose name sorts first by ordinal order and returns its
        /// address without the newline. First throws if only lo exists.
        /// </summary>
        static string FirstMac() => Directory.GetDirectories("/sys/class/net").Select(Path.GetFileName)
            .Where(n => n != "lo").OrderBy(n => n, StringComparer.Ordinal)
            .Select(n => File.ReadAllText($"/sys/class/net/{n}/address").Trim()).First();

        [Fact]
        public void Snmp_report_carries_mac_and_wlan_state()
        {
            File.Delete(Far("snmp.log"));
            // WLAN is opened so the report carries status 1, and it is closed again before the
            // check so that later tests start with it closed.
            Wlan.btWLANOpen();
            Assert.Equal(0, Snmp.btSendSNMPMonitorInfo());
            Wlan.btWLANClose();
            // The log line is the MAC, a space, then the WLAN status of 1.
            Assert.Equal(FirstMac() + " 1\n", File.ReadAllText(Far("snmp.log")));
        }

        [Fact]
        public void Usb_reports_what_open_set_until_closed()
        {
            int enable = 0, connect = 0;
            uint func = 0, storage = 0;
            Assert.Equal(0, Usb.btUSBOpen(2, 1));
            Assert.Equal(0, Usb.btUSBGetSetting(ref enable, ref func, ref storage));
            // Open(2, 1) reads back as enable 1, func 2 and storage 1.
            Assert.Equal((1, 2u, 1u), (enable, func, storage));
            Assert.Equal(0, Usb.btUSBGetConnectStatus(ref connect));
            Assert.Equal(1, connect);
            Assert.Equal(0, Usb.btUSBClose());
            Assert.Equal(0, Usb.btUSBGetConnectStatus(ref connect));
            Assert.Equal(0, connect);
            // After close, the connect status reads 0 and a second close gives NOT_OPEN.
            Assert.Equal(NOT_OPEN, Usb.btUSBClose());
        }

        [Fact]
        public void Versions_and_network_adapter()
        {
            var core = new StringBuilder(64);
            // wrap starts as "old", which shows that the call replaces the text with the assembly
            // version.
            var wrap = new StringBuilder("old");
            Assert.Equal(0, Utility.btGetCommLibCoreVersion(core));
            Assert.Equal("btCommLib stand-in 1.0", core.ToString());
            Assert.Equal(0, Utility.btGetCommLibWrapVersion(ref wrap));
            Assert.Equal(typeof(Utility).Assembly.GetName().Version.ToString(), wrap.ToString());
            StringBuilder none = null;
            // A null builder gives -1, the same value as PARAM.
            Assert.Equal(-1, Utility.btGetCommLibWrapVersion(ref none));
            Assert.Equal(3, RoundTrip(p => Utility.btSetNetworkAdapter(1, 2, p), p => Utility.btGetNetworkAdapter(1, 2, p), 3));
        }

        [Fact]
        public void Wireless_lan_mac_signal_and_properties()
        {
            // The signal file holds one level per line. Index 1 reads the second line, 45, and
            // index 2 is past the end, which gives INDEX.
            File.WriteAllText(Far("signal"), "70\n45\n");
            var mac = new StringBuilder(17);
            uint value = 0;
            Assert.Equal(0, Wlan.btWLANOpen());
            Assert.Equal(0, Wlan.btWLANGetMacAddr(mac));
            Assert.Equal(FirstMac(), mac.ToString());
            Assert.Equal(0, Wlan.btWLANGetStatus(ref value));
            Assert.Equal(1u, value);
            Assert.Equal(0, Wlan.btWLANGetSignalLevel(1, ref value));
            Assert.Equal(45u, value);
            Assert.Equal(INDEX, Wlan.btWLANGetSignalLevel(2, ref value));
            Assert.Equal(4, RoundTrip(p => Wlan.btWLANSetProperty(8, p), p => Wlan.btWLANGetProperty(8, p), 4));
            Assert.Equal(0, Wlan.btWLANClose());
            Assert.Equal(0, Wlan.btWLANGetStatus(ref value));
            // After close, the status reads 0.
            Assert.Equal(0u, value);
        }
    }
}
