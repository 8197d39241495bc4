/*
 * Detects connected devices, treats the first as a USB225, prints its model, serial number and two
 * channel readings, then sets channel 0 to the first and last listed sampling rates and back to
 * its starting rate.
 */
using ALDEVIA.Devices;
using System;
using System.Collections.Generic;
using System.Linq;

namespace USB225ConsoleExample
{
    class Program
    {
        static void Main(string[] args)
        {
            DeviceRepository deviceRepository = new DeviceRepository();
            List<Device> devices = deviceRepository.DetectDevices().ToList();
            // Needs at least one detected device, and the first must be a DeviceUSB225; otherwise
            // First or the later calls throw.
            DeviceUSB225 deviceUSB2 = devices.First() as DeviceUSB225;

            Console.WriteLine("Model number: " + deviceUSB2.GetModelNumber());
            Console.WriteLine("Instrument serial number: " + deviceUSB2.GetInstrumentSerialNumber());
            Console.WriteLine("Channel 0 reading: " + deviceUSB2.GetChannelXReading(0).ToString());
            Console.WriteLine("Channel 1 reading: " + deviceUSB2.GetChannelXReading(1).ToString());

            // Saved before any change so the rate can be restored at the end.
            string currentSamplingRate = deviceUSB2.GetChannelXSamplingRate(0);
            Console.WriteLine("Current sampling rate: " + currentSamplingRate);

            List<string> samplingRates = deviceUSB2.GetChannelXSamplingRatePossibleValues(0);
            deviceUSB2.SetChannelXSamplingRate(0, samplingRates.First());
            Console.WriteLine("Samlping rate set to: " + deviceUSB2.GetChannelXSamplingRate(0));

            deviceUSB2.SetChannelXSamplingRate(0, samplingRates.Last());
            Console.WriteLine("Samlping rate set to: " + deviceUSB2.GetChannelXSamplingRate(0));

            deviceUSB2.SetChannelXSamplingRate(0, currentSamplingRate);
            // Prints the saved value rather than reading the rate back from the device.
            Console.WriteLine("Sampling rate set to original configuration of :" + currentSamplingRate);

            Console.Read();
        }
    }
}
