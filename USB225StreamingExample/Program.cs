/*
 * Finds the first detected device, sets channel 0 to a sampling rate of 20, and prints converted
 * stream values until Q is pressed, with the pre- and post-streaming calls bracketing the reads.
 */
using ALDEVIA.Devices;
using System;
using System.Linq;

namespace USB225StreamingExample
{
    class Program
    {
        static void Main(string[] args)
        {
            var devRepo = new DeviceRepository();
            var devices = devRepo.DetectDevices().ToList();
            var dev = devices.First() as DeviceUSB225;

            var possibleSamplingFrequenciesForCh0 = dev.GetChannelXSamplingRatePossibleValues(0);
            // First throws if "20" is not among the offered values for channel 0.
            dev.SetChannelXSamplingRate(0, possibleSamplingFrequenciesForCh0.First(x => x == "20")); // 20 Hz

            Console.WriteLine("Running pre streaming operations");
            dev.PreStreamingOperations();

            Console.WriteLine("Press Q to stop");
            // Polls the stream while no key is waiting; any key other than Q is consumed and
            // streaming resumes.
            do
            {
                while (!Console.KeyAvailable)
                {
                    var streamingDataPoints = dev.GetStreamingDataConverted();
                    foreach (var streamingDataPoint in streamingDataPoints)
                    {
                        Console.WriteLine(streamingDataPoint.ConvertedValue);
                    }
                }
            } while (Console.ReadKey(true).Key != ConsoleKey.Q);

            Console.WriteLine("Running post streaming operations");
            dev.PostStreamingOperations();
        }
    }
}
