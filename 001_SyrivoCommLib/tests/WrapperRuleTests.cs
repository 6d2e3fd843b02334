/*
 * Checks the wrappers' own handling of bad input and failed calls. A null target or DUN property
 * is refused with PARAM. A StringBuilder output is emptied even when the call fails. A ref struct
 * stays as it was when the call fails.
 */
using System.Text;
using Syrivo.LibDef;
using Xunit;
using static Syrivo.CommLib.Tests.StandIn;

namespace Syrivo.CommLib.Tests
{
    /// <summary>The wrappers' own rules, on top of what the native side answers.</summary>
    public class WrapperRuleTests
    {
        [Fact]
        public void A_null_target_or_dun_property_arrives_as_the_placeholder_and_is_refused()
        {
            RadioWithPeers();
            Assert.Equal(PARAM, Bluetooth.btBluetoothSPPConnect(null, 0));
            Assert.Equal(PARAM, Bluetooth.btBluetoothPairing(null, 4, new StringBuilder("1234")));
            Assert.Equal(PARAM, BiCom.btBiComConnect(null, 0));
            Assert.Equal(PARAM, Bluetooth.btBluetoothDUNSetProperty(null, new StringBuilder("e"), new BT_BLUETOOTH_DUN_PROPERTY { telnumber = "1" }));
            Assert.Equal(PARAM, Bluetooth.btBluetoothDUNSetProperty(Peer, new StringBuilder("e"), null));
            Bluetooth.btBluetoothClose();
        }

        [Fact]
        public void Copy_back_overwrites_the_callers_builder_even_on_failure()
        {
            // Starting with "stale" shows that the failed call still empties the builder.
            var mac = new StringBuilder("stale", 32);
            Assert.Equal(NOT_OPEN, Wlan.btWLANGetMacAddr(mac));
            Assert.Equal("", mac.ToString());
            var option = new StringBuilder("stale", 32);
            Assert.Equal(NOT_FOUND, RQMgr.btRQGetOption(99, 0, 99, option));
            Assert.Equal("", option.ToString());
        }

        [Fact]
        public void Ref_structs_are_left_as_they_were_on_failure()
        {
            RadioWithPeers();
            // target starts as Away and prop as "kept", so an unchanged value is easy to see after
            // the failures.
            var target = Away;
            var prop = new BT_BLUETOOTH_DUN_PROPERTY { telnumber = "kept" };
            Assert.Equal(INDEX, Bluetooth.btBluetoothGetPairDeviceResult(99, ref target));
            Assert.Equal(NOT_FOUND, Bluetooth.btBluetoothDUNGetProperty(ref target, new StringBuilder("nowhere"), ref prop));
            Assert.Equal((Away, "kept"), (target, prop.telnumber));
            Bluetooth.btBluetoothClose();
        }
    }
}
