// Part of the stand-in for FTDI's D2XX driver (see FTDI.cs): the simulated instruments. They are
// read from the plain text file named by the environment variable FTD2XX_DEVICES (no variable:
// no device attached). One block per instrument:
//
//   [device]
//   serial = FT0001            the FTDI serial number
//   description = USB225 FT230X
//   protocol = qia             qia: the firmware command set; gen0: the older boards' packets
//   <key> = <value>            read by the protocol (see its file)
//
// A line starting with # is a comment. State lives per device and is shared by every FTDI object
// opened on the same index; it is kept until the file's path or text changes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace FTD2XX_NET
{
    internal static class SimulatedDevices
    {
        private static readonly object gate = new object();
        private static string loadedPath, loadedText;
        private static List<SimulatedDevice> devices = new List<SimulatedDevice>();

        internal static List<SimulatedDevice> Current()
        {
            lock (gate)
            {
                string path = Environment.GetEnvironmentVariable("FTD2XX_DEVICES");
                string text = string.IsNullOrEmpty(path) || !File.Exists(path) ? string.Empty : File.ReadAllText(path);
                if (path != loadedPath || text != loadedText)
                {
                    devices = Parse(text);
                    loadedPath = path;
                    loadedText = text;
                }
                return devices;
            }
        }

        private static List<SimulatedDevice> Parse(string text)
        {
            var blocks = new List<Dictionary<string, string>>();
            foreach (var raw in text.Split('\n'))
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith("#")) continue;
                if (line.StartsWith("["))
                {
                    blocks.Add(new Dictionary<string, string>());
                    continue;
                }
                int eq = line.IndexOf('=');
                if (eq < 0 || blocks.Count == 0) continue;
                blocks.Last()[SimulatedDevice.Key(line.Substring(0, eq))] = line.Substring(eq + 1).Trim();
            }
            return blocks.Select(SimulatedDevice.Create).ToList();
        }
    }

    /// <summary>
    /// A simulated instrument. Without a known protocol it answers nothing.
    /// </summary>
    internal class SimulatedDevice
    {
        protected readonly Dictionary<string, string> Settings;
        protected readonly Queue<byte> Rx = new Queue<byte>();

        internal string SerialNumber => Setting("serial", string.Empty);
        internal string Description => Setting("description", string.Empty);

        protected SimulatedDevice(Dictionary<string, string> settings)
        {
            Settings = settings;
        }

        internal static SimulatedDevice Create(Dictionary<string, string> settings)
        {
            switch (settings.TryGetValue("protocol", out var protocol) ? protocol.ToLowerInvariant() : string.Empty)
            {
                case "gen0": return new Gen0Board(settings);
                case "qia": return new QiaInstrument(settings);
                default: return new SimulatedDevice(settings);
            }
        }

        /// <summary>Keys are matched without regard to case or to runs of blanks.</summary>
        internal static string Key(string key) => Regex.Replace(key.Trim(), @"\s+", " ").ToLowerInvariant();

        protected string Setting(string key, string fallback)
        {
            return Settings.TryGetValue(Key(key), out var value) ? value : fallback;
        }

        internal virtual int Available()
        {
            lock (Rx) return Rx.Count;
        }

        internal virtual int Read(byte[] buffer, int count)
        {
            lock (Rx)
            {
                int n = Math.Min(count, Rx.Count);
                for (int i = 0; i < n; i++) buffer[i] = Rx.Dequeue();
                return n;
            }
        }

        internal virtual void Write(byte[] data)
        {
        }

        internal virtual void Purge()
        {
            lock (Rx) Rx.Clear();
        }
    }
}
