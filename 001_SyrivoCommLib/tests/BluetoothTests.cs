/*
 * Tests the Bluetooth and BiCom wrappers against a far side kept as files under the folder Far
 * returns. A devices file lists the peers in range, and sends, transfers and key presses show up
 * as files there. xUnit builds a new instance for each test, so the constructor writes the peer
 * list and opens the radio before every test, and Dispose closes it afterwards. Return codes are
 * compared with the shared result-code constants, and 0 is success.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using Syrivo.LibDef;
using Xunit;
using static Syrivo.CommLib.Tests.StandIn;

namespace Syrivo.CommLib.Tests
{
    public class BluetoothTests : IDisposable
    {
        public BluetoothTests() => RadioWithPeers();

        /// <summary>
        /// xUnit calls Dispose after each test even when an assertion fails, so the radio is never
        /// left open for the next test.
        /// </summary>
        public void Dispose() => Bluetooth.btBluetoothClose();

        [Fact]
        public void Radio_and_discovery()
        {
            // RoundTrip writes 5, sets it, zeroes the buffer and then gets it, so a result of 5
            // shows the value was stored under id 1.
            Assert.Equal(5, RoundTrip(p => Bluetooth.btBluetoothSetLocalInfo(1, p), p => Bluetooth.btBluetoothGetLocalInfo(1, p), 5));
            uint devnum = 0;
            Assert.Equal(0, Bluetooth.btBluetoothInquiry(ref devnum));
            // Only the two lines RadioWithPeers wrote are counted; Away is not in the devices
            // file.
            Assert.Equal(2u, devnum);
            var found = new BT_BLUETOOTH_TARGET();
            Assert.Equal(0, Bluetooth.btBluetoothGetInquiryResult(1, ref found));
            // Results are zero-based, so index 1 is the second line of the devices file, Peer Two.
            Assert.Equal(Second, found);
            Assert.Equal(0, Bluetooth.btBluetoothCancelInquiry());
            // Cancelling drops the inquiry results, so even index 0 now gives INDEX.
            Assert.Equal(INDEX, Bluetooth.btBluetoothGetInquiryResult(0, ref found));
            Assert.Equal(0, Bluetooth.btBluetoothClose());
            // After the radio is closed, calls give NOT_OPEN instead of using the old state.
            Assert.Equal(NOT_OPEN, Bluetooth.btBluetoothInquiry(ref devnum));
        }

        [Fact]
        public void Pairing_lists_and_removes_the_device()
        {
            // devnum starts at 9, so the later check for 1 proves that the call wrote it.
            uint devnum = 9;
            // The three-digit "123" is refused with PIN. With a four-digit PIN, Away gives
            // NOT_FOUND because it is not in range.
            Assert.Equal(PIN, Bluetooth.btBluetoothPairing(Peer, 4, new StringBuilder("123")));
            Assert.Equal(NOT_FOUND, Bluetooth.btBluetoothPairing(Away, 4, new StringBuilder("1234")));
            Assert.Equal(0, Bluetooth.btBluetoothPairing(Peer, 4, new StringBuilder("1234")));
            Assert.Equal(0, Bluetooth.btBluetoothGetPairDevice(ref devnum));
            Assert.Equal(1u, devnum);
            var paired = new BT_BLUETOOTH_TARGET();
            Assert.Equal(0, Bluetooth.btBluetoothGetPairDeviceResult(0, ref paired));
            Assert.Equal(Peer, paired);
            Assert.Equal(0, Bluetooth.btBluetoothUnPairing(Peer));
            // A second unpair of the same device gives NOT_FOUND, and the pair list then counts 0.
            Assert.Equal(NOT_FOUND, Bluetooth.btBluetoothUnPairing(Peer));
            Assert.Equal(0, Bluetooth.btBluetoothGetPairDevice(ref devnum));
            Assert.Equal(0u, devnum);
        }

        [Fact]
        public void Serial_port_sends_and_receives()
        {
            byte[] data = Encoding.ASCII.GetBytes("ping");
            // One 16-byte unmanaged buffer serves both send and receive. It must be freed by hand
            // at the end.
            IntPtr buf = Marshal.AllocCoTaskMem(16);
            uint size = 0;
            Assert.Equal(0, Bluetooth.btBluetoothSPPConnect(Peer, 1000));
            Marshal.Copy(data, 0, buf, data.Length);
            Assert.Equal(0, Bluetooth.btBluetoothSPPSend(buf, (uint)data.Length, ref size));
            Assert.Equal(4u, size);
            // Zeroing the buffer before the receive means the "ping" read back cannot be bytes
            // left over from the send.
            Marshal.Copy(new byte[16], 0, buf, 16);
            // size is reused here. Receive sets it to the 4 bytes that came back, which sizes the
            // managed copy below.
            Assert.Equal(0, Bluetooth.btBluetoothSPPRecv(buf, 16, ref size));
            var back = new byte[size];
            Marshal.Copy(buf, back, 0, (int)size);
            Assert.Equal("ping", Encoding.ASCII.GetString(back));
            Assert.Equal(0, Bluetooth.btBluetoothSPPDisconnect());
            // buf is freed only after this call, because the call still takes the pointer.
            Assert.Equal(NOT_OPEN, Bluetooth.btBluetoothSPPSend(buf, 4, ref size));
            Marshal.FreeCoTaskMem(buf);
        }

        [Fact]
        public void Headset_keeps_its_gains()
        {
            uint spk = 0, mic = 0;
            // Gains can't be set until a headset connection exists.
            Assert.Equal(NOT_OPEN, Bluetooth.btBluetoothHSPSetGain(5, 7));
            Assert.Equal(0, Bluetooth.btBluetoothHSPConnect(Peer));
            Assert.Equal(0, Bluetooth.btBluetoothHSPSetGain(5, 7));
            Assert.Equal(0, Bluetooth.btBluetoothHSPGetGain(ref spk, ref mic));
            Assert.Equal((5u, 7u), (spk, mic));
            Assert.Equal(0, Bluetooth.btBluetoothHSPDisconnect());
        }

        [Fact]
        public void Dial_up_needs_its_entry()
        {
            var prop = new BT_BLUETOOTH_DUN_PROPERTY { telnumber = "0451234567", username = "user", password = "secret" };
            // The entry is stored under the name "office" together with Peer. Reading it back by
            // that name fills both the target and the property.
            Assert.Equal(0, Bluetooth.btBluetoothDUNSetProperty(Peer, new StringBuilder("office"), prop));
            var target = new BT_BLUETOOTH_TARGET();
            var read = new BT_BLUETOOTH_DUN_PROPERTY();
            Assert.Equal(0, Bluetooth.btBluetoothDUNGetProperty(ref target, new StringBuilder("office"), ref read));
            Assert.Equal((Peer, prop), (target, read));
            // An entry name that was never set gives NOT_FOUND.
            Assert.Equal(NOT_FOUND, Bluetooth.btBluetoothDUNConnect(Peer, new StringBuilder("home")));
            Assert.Equal(0, Bluetooth.btBluetoothDUNConnect(Peer, new StringBuilder("office")));
            Assert.Equal(0, Bluetooth.btBluetoothDUNDisconnect());
        }

        [Fact]
        public void File_transfer_puts_gets_and_deletes()
        {
            // back is a new path next to the temp file, so the get has to create it.
            string local = LocalFile("ftp body"), back = local + ".back";
            Assert.Equal(0, Bluetooth.btBluetoothFTPConnect(Peer, new StringBuilder("pw")));
            Assert.Equal(0, Bluetooth.btBluetoothFTPPut(new StringBuilder(local), new StringBuilder("ftp.txt")));
            // The put places the file in the Far folder under its remote name.
            Assert.Equal("ftp body", File.ReadAllText(Far("ftp.txt")));
            Assert.Equal(0, Bluetooth.btBluetoothFTPGet(new StringBuilder(back), new StringBuilder("ftp.txt")));
            Assert.Equal("ftp body", File.ReadAllText(back));
            Assert.Equal(0, Bluetooth.btBluetoothFTPDelete(new StringBuilder("ftp.txt")));
            // Once the remote file is deleted, getting it again gives NOT_FOUND.
            Assert.Equal(NOT_FOUND, Bluetooth.btBluetoothFTPGet(new StringBuilder(back), new StringBuilder("ftp.txt")));
            Assert.Equal(0, Bluetooth.btBluetoothFTPDisconnect());
        }

        [Fact]
        public void Network_and_hid_host_connect_to_devices_in_range()
        {
            Assert.Equal(NOT_FOUND, Bluetooth.btBluetoothPANConnect(Away));
            Assert.Equal(0, Bluetooth.btBluetoothPANConnect(Peer));
            Assert.Equal(0, Bluetooth.btBluetoothPANDisconnect());
            // A second disconnect finds no link and gives NOT_OPEN.
            Assert.Equal(NOT_OPEN, Bluetooth.btBluetoothPANDisconnect());
            Assert.Equal(0, Bluetooth.btBluetoothHIDConnect(Second));
            Assert.Equal(0, Bluetooth.btBluetoothHIDDisconnect());
        }

        [Fact]
        public void Keyboard_device_sends_keys_and_reports_leds()
        {
            // The log is deleted first so that the content check sees only this test's sends.
            File.Delete(Far("hid.log"));
            uint state = 0, leds = 0;
            var target = new BT_BLUETOOTH_TARGET();
            // In device mode, open must come before connect.
            Assert.Equal(NOT_OPEN, Bluetooth.btBluetoothHIDDeviceConnect(Peer));
            Assert.Equal(0, Bluetooth.btBluetoothHIDDeviceOpen(0));
            Assert.Equal(0, Bluetooth.btBluetoothHIDDeviceConnect(Peer));
            Assert.Equal(0, Bluetooth.btBluetoothHIDDeviceSend(2, 0x04));
            Assert.Equal(0, Bluetooth.btBluetoothHIDDeviceSend(0, 0x39));
            Assert.Equal(0, Bluetooth.btBluetoothHIDDeviceGetInfo(ref target, ref state, ref leds));
            Assert.Equal((Peer, 1u, 2u), (target, state, leds));
            // Each send adds a line with its two arguments in decimal, so 0x04 is logged as 4 and
            // 0x39 as 57.
            Assert.Equal("2 4\n0 57\n", File.ReadAllText(Far("hid.log")));
            Assert.Equal(0, Bluetooth.btBluetoothHIDDeviceDisconnect());
            Assert.Equal(0, Bluetooth.btBluetoothHIDDeviceGetInfo(ref target, ref state, ref leds));
            // The state is 1 while connected and reads 0 after disconnect.
            Assert.Equal(0u, state);
        }

        [Fact]
        public void Connection_settings_are_kept_by_id()
        {
            Assert.Equal(30, RoundTrip(p => Bluetooth.btBluetoothSetConnectInfo(2, p), p => Bluetooth.btBluetoothGetConnectInfo(2, p), 30));
            IntPtr other = Marshal.AllocCoTaskMem(4);
            // An id that was never set gives NOT_FOUND. The buffer is still 4 bytes, because the
            // get writes a 4-byte value.
            Assert.Equal(NOT_FOUND, Bluetooth.btBluetoothGetConnectInfo(77, other));
            Marshal.FreeCoTaskMem(other);
        }

        [Fact]
        public void Two_way_link_sends_to_the_peer()
        {
            File.Delete(Far("bicom.out"));
            // The property for id 1 round-trips the value 9.
            Assert.Equal(9, RoundTrip(p => BiCom.btBiComSetProperty(1, p), p => BiCom.btBiComGetProperty(1, p), 9));
            byte[] data = Encoding.ASCII.GetBytes("hello");
            IntPtr buf = Marshal.AllocCoTaskMem(data.Length);
            Marshal.Copy(data, 0, buf, data.Length);
            // Sending before a connection exists gives NOT_OPEN.
            Assert.Equal(NOT_OPEN, BiCom.btBiComSend(buf, 5, 0));
            Assert.Equal(0, BiCom.btBiComConnect(Peer, 1000));
            Assert.Equal(0, BiCom.btBiComSend(buf, 5, 0));
            Assert.Equal(0, BiCom.btBiComDisconnect());
            Marshal.FreeCoTaskMem(buf);
            // The file is checked after the disconnect, and it holds exactly the five bytes sent.
            Assert.Equal("hello", File.ReadAllText(Far("bicom.out")));
        }
    }
}
