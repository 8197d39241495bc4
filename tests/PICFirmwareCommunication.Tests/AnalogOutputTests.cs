/*
 * Checks the analog output settings of simulated qia instruments of four models. Each test builds
 * device text from Instrument blocks and detects the devices. It then sets an offset, span, gain,
 * range, filter mode or DAC state through a channel call and reads it back both through profile 3,
 * the profile of channel 0, and through the channel. A value outside a model's table throws
 * ArgumentException and leaves the stored value as it was.
 */
using System;
using System.Linq;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class AnalogOutputTests
    {
        /// <summary>
        /// A one-channel instrument whose channel 0 uses profile 3, so a channel call that skipped
        /// the channel's profile would miss the value that the profile call reads.
        /// </summary>
        internal static string Instrument(string model, string serial, string presets = "") => $@"[device]
serial = FT{serial}
description = {model} FT230X
protocol = qia
model = {model}
instrument serial = {serial}
01 06 = 01
01 0a 00 = 03
{presets}";

        [Fact]
        public void EachAnalogModelKeepsOffsetAndSpanPerProfileAndDirection()
        {
            // The blocks are joined end to end. This works because each Instrument text starts
            // with a [device] line, which opens a new block in the parser, and ends with a newline
            // when presets is empty; a presets argument must itself end with a newline if another
            // block follows it.
            DeviceFile.Attach(Instrument("QIA123", "11") + Instrument("QIA124", "12") + Instrument("IAA105", "13") + Instrument("IDC250", "14"));

            // Cast throws while ToList enumerates if any detected model lacks the analog
            // characteristics interface, so this line already checks all four models.
            var devices = new DeviceRepository().DetectDevices().Cast<ISupportAnalogCharacteristics>().ToList();

            Assert.Equal(4, devices.Count);
            foreach (var device in devices)
            {
                device.SetChannelXDirectionXOffset(0, CalibrationDirections.Negative, 123456);
                device.SetChannelXDirectionXSpan(0, CalibrationDirections.Negative, 654321);
                // Read back through profile 3 rather than channel 0, so a channel setter that
                // wrote to some other profile fails here.
                Assert.Equal(123456u, device.GetProfileXDirectionXOffset(3, CalibrationDirections.Negative));
                Assert.Equal(654321u, device.GetChannelXDirectionXSpan(0, CalibrationDirections.Negative));
                // The positive direction of the same profile stays 0, so the negative writes did
                // not reach it.
                Assert.Equal(0u, device.GetProfileXDirectionXOffset(3, CalibrationDirections.Positive));
            }
        }

        [Fact]
        public void OutputRangesGoThroughTheModelsOwnTables()
        {
            DeviceFile.Attach(Instrument("QIA124", "12") + Instrument("IAA105", "13"));
            var devices = new DeviceRepository().DetectDevices();
            // Single also checks that each model was detected as its own device class.
            var qia124 = devices.OfType<DeviceQIA124>().Single();
            var iaa105 = devices.OfType<DeviceIAA105>().Single();

            qia124.SetChannelXOffsetOutputRange(0, "-5V - +5V");
            qia124.SetChannelXSpanOutputRange(0, "0V - 10V");
            iaa105.SetChannelXOffsetOutputRange(0, "-6V - +6V");

            Assert.Equal("-5V - +5V", qia124.GetProfileXOffsetOutputRange(3));
            Assert.Equal("0V - 10V", qia124.GetChannelXSpanOutputRange(0));
            Assert.Equal("-6V - +6V", iaa105.GetProfileXOffsetOutputRange(3));
            // A QIA124 range is not in the IAA105's table: nothing is sent.
            Assert.Throws<ArgumentException>(() => iaa105.SetChannelXOffsetOutputRange(0, "-5V - +5V"));
            // The rejected call leaves the earlier range in place.
            Assert.Equal("-6V - +6V", iaa105.GetChannelXOffsetOutputRange(0));
        }

        [Fact]
        public void IAA105GainIsKeptPerDirectionAndOnlyTableGainsAreAccepted()
        {
            // The IAA105 always uses the revision 0 gain commands (4-byte gain), whatever its firmware.
            var iaa105 = DeviceFile.Detect<DeviceIAA105>(Instrument("IAA105", "13", "firmware = 2.1.0\n03 11 03 00 = 00 00 00 01\n"));

            iaa105.SetChannelXDirectionXGain(0, CalibrationDirections.Negative, "596.78");

            Assert.Equal("596.78", iaa105.GetProfileXDirectionXGain(3, CalibrationDirections.Negative));
            // The positive direction keeps its own gain after the negative one is set.
            Assert.Equal("1520.42", iaa105.GetChannelXDirectionXGain(0, CalibrationDirections.Positive));
            // 600 is not one of the IAA105's table gains, so it throws and 596.78 stays stored.
            Assert.Throws<ArgumentException>(() => iaa105.SetChannelXDirectionXGain(0, CalibrationDirections.Negative, "600"));
            Assert.Equal("596.78", iaa105.GetChannelXDirectionXGain(0, CalibrationDirections.Negative));
        }

        [Fact]
        public void IAA105BandwidthIsTheProfilesFilterMode()
        {
            var iaa105 = DeviceFile.Detect<DeviceIAA105>(Instrument("IAA105", "13"));

            iaa105.SetChannelXFilterMode(0, "10 kHz");

            Assert.Equal(new[] { "Off", "1 kHz", "10 kHz" }, iaa105.GetAvailableBandwidths());
            // The filter mode set on channel 0 comes back from profile 3.
            Assert.Equal("10 kHz", iaa105.GetProfileXFilterMode(3));
            Assert.Throws<ArgumentException>(() => iaa105.SetChannelXFilterMode(0, "5 kHz"));
            Assert.Equal("10 kHz", iaa105.GetChannelXFilterMode(0));
        }

        [Fact]
        public void IDC250DACOutputRangeAndStateAreSetAndReadBack()
        {
            var idc250 = DeviceFile.Detect<DeviceIDC250>(Instrument("IDC250", "14"));
            int? changedChannel = null;
            // Records the channel number carried by the range-changed event, so the test can check
            // that the event fired for channel 0.
            idc250.ChannelXDACOutputRangeChanged += (s, e) => changedChannel = e.ChannelNumber;

            idc250.SetChannelXDACOutputRange(0, "+/- 10V");
            idc250.SetDACOutputState(1);

            Assert.Equal("+/- 10V", idc250.GetProfileXDACOutputRange(3));
            Assert.Equal(0, changedChannel);
            Assert.True(idc250.DACOutputIsEnabled());
            // 0V - 12V is not in the IDC250's range table, so the range read back below is
            // unchanged.
            Assert.Throws<ArgumentException>(() => idc250.SetChannelXDACOutputRange(0, "0V - 12V"));
            Assert.Equal("+/- 10V", idc250.GetChannelXDACOutputRange(0));
        }
    }
}
