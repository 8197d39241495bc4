// Part of the stand-in for FTDI's D2XX driver (see FTDI.cs): a simulated instrument that speaks
// the firmware command set ("protocol = qia"), not a real one. It answers the frames that the library's
// CommandBase builds, [00, size, hi, lo, arguments…, payload…, checksum], where the checksum is
// the low byte of the sum of every byte times its position (from 1). A reply is framed the same
// way and is built when it is read, as long as the read asks for (one opcode can have decoders of
// different lengths); a number sits right-aligned before the checksum. A Set (02/nn, 04/nn)
// stores its argument and payload bytes where the Get (01/nn, 03/nn) with the same leading
// argument bytes reads them back, and is acknowledged with 00 05 hi lo cs. Gets with nothing
// stored answer zero bytes. A frame that is not well formed, or an unknown system command, gets
// no reply.
//
// Keys of a qia block in the device file (values are hex bytes unless said otherwise):
//   model = USB225                  01/01, ASCII padded with zero bytes to 10
//   item number = FSH03633          01/02, likewise
//   instrument serial = 123456      01/00, decimal
//   firmware = 1.4.2                01/04, major.minor[.patch], as many parts as the read asks
//   firmware date = 2024-03-12      01/05, sent as month, day, two-digit year
//   hardware = 2                    01/03, decimal
//   adc <channel> = 9000000 …       raw ADC values (decimal, or hex with 0x) that 00/05 [channel],
//                                   00/13 and the stream step through in turn
//   encoder = 250 -120 …            encoder counts for 00/06, 00/13 and encoder logs: a positive
//                                   count goes in the first (clockwise) 16-bit pair, a negative
//                                   one's size in the second
//   temperature = 1490 …            raw board temperature readings for 00/07 (the model converts)
//   sampling rates = 2.5 5 … 4800   Hz by sampling-rate key (03/1E) from key 0; the last is the top
//                                   rate, streamed as 3-byte packets. Default: the firmware's rate
//                                   codes 00–0F (2.5 … 38400), 10 (1) and 11 (1000), no top rate
//   stream checksum offset = 1      added to each stream packet's checksum (QIA123); default 0
//   eeprom <hex address> = bytes    EEPROM contents from that address (01/08, 02/08); unset: FF
//   log <n> = <5 bytes> <samples>   a stored data log: the setup bytes 02/4D sends after the index
//                                   (word size, rate code, source, sync tag, profile), then the
//                                   decimal number of samples; stamped with the time of loading
//   <hi> <lo> <args…> = <value>     preset: what Get hi/lo with those argument bytes answers, e.g.
//                                   03 17 00 = 02. A value may also be "float 1000" (4 bytes, as
//                                   the float decoder reads), "uint 9000000" (4 bytes) or "text AB".
//                                   TEDS pages are presets of 01 1E <page> (32 bytes); the TEDS
//                                   counts as connected (01/20) once a page is there.
//
// Computed: 00/01 echoes the inquiry; 00/05, 00/06, 00/07, 00/13 step through the lists above;
// 00/0C 01 starts the stream (no reply) and 00 stops it; 01/08 and 02/08 read and write the
// EEPROM; 02/1E writes an 8-byte block into a TEDS page; 02/40 stores a log note for 01/40;
// 02/4D, 02/4E, 02/43 set up, start and stop a log, 02/44 erases it; 01/3B answers its preamble
// from the log and the profile's stored calibration, and 01/42 its data after a 5-byte ack.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Text;

namespace FTD2XX_NET
{
    internal class QiaInstrument : SimulatedDevice
    {
        /// <summary>The firmware's rate codes (sampling-rate keys, log rates) in Hz.</summary>
        private static readonly double[] RateCodes = { 2.5, 5, 10, 16.6, 20, 50, 60, 100, 400, 1200, 2400, 4800, 7200, 14400, 19200, 38400, 1, 1000 };
        private const int MaxLogSamples = 100000;

        private readonly List<KeyValuePair<string, byte[]>> store = new List<KeyValuePair<string, byte[]>>();
        private readonly Dictionary<string, long[]> lists = new Dictionary<string, long[]>();
        private readonly Dictionary<string, int> positions = new Dictionary<string, int>();
        private readonly Dictionary<int, byte> eeprom = new Dictionary<int, byte>();
        private readonly Dictionary<int, Log> logs = new Dictionary<int, Log>();
        private readonly double[] rates;
        private readonly bool hasTopRate;
        private readonly int streamChecksumOffset;
        private readonly Stopwatch clock = Stopwatch.StartNew();
        private byte[] pending, date, time;
        private bool streaming;
        private double streamStart;
        private long emitted;

        private class Log
        {
            public byte[] Setup;     // word size, rate code, source, sync tag, profile
            public byte[] Stamp;     // month, weekday, day, year, 24-hour, pm, hour, minute, second
            public double? Since;    // clock seconds while logging
            public int Samples;
        }

        internal QiaInstrument(Dictionary<string, string> settings) : base(settings)
        {
            Store("01 00", BigEndian(uint.Parse(Setting("instrument serial", "0"), CultureInfo.InvariantCulture), 4));
            Store("01 01", Padded(Setting("model", string.Empty)));
            Store("01 02", Padded(Setting("item number", string.Empty)));
            Store("01 03", new[] { byte.Parse(Setting("hardware", "0"), CultureInfo.InvariantCulture) });
            Store("01 04", Setting("firmware", "0.0.0").Split('.').Select(byte.Parse).ToArray());
            if (DateTime.TryParse(Setting("firmware date", string.Empty), CultureInfo.InvariantCulture, DateTimeStyles.None, out var built))
                Store("01 05", new[] { (byte)built.Month, (byte)built.Day, (byte)(built.Year % 100) });
            string rateList = Setting("sampling rates", string.Empty);
            hasTopRate = rateList.Length > 0;
            rates = hasTopRate ? Numbers(rateList) : RateCodes;
            streamChecksumOffset = int.Parse(Setting("stream checksum offset", "0"), CultureInfo.InvariantCulture);
            foreach (var setting in settings)
            {
                string[] key = setting.Key.Split(' ');
                if (key.Length > 1 && key.All(k => k.Length == 2 && int.TryParse(k, NumberStyles.HexNumber, null, out _)))
                    Store(key[0] + " " + key[1], key.Skip(2).Select(k => Convert.ToByte(k, 16)).Concat(Value(setting.Value)).ToArray());
                else if (key[0] == "adc" || key[0] == "encoder" || key[0] == "temperature")
                    lists[setting.Key] = Numbers(setting.Value).Select(x => (long)x).ToArray();
                else if (key[0] == "eeprom" && key.Length == 2)
                {
                    byte[] bytes = Hex(setting.Value);
                    for (int i = 0; i < bytes.Length; i++) eeprom[Convert.ToInt32(key[1], 16) + i] = bytes[i];
                }
                else if (key[0] == "log" && key.Length == 2)
                {
                    string[] parts = setting.Value.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                    logs[int.Parse(key[1])] = new Log { Setup = parts.Take(5).Select(h => Convert.ToByte(h, 16)).ToArray(), Stamp = Clock(), Samples = int.Parse(parts[5]) };
                }
            }
        }

        internal override int Available()
        {
            lock (Rx)
            {
                Flush(-1);
                Pump();
                return Rx.Count;
            }
        }

        internal override int Read(byte[] buffer, int count)
        {
            lock (Rx)
            {
                Flush(count);
                Pump();
                return base.Read(buffer, count);
            }
        }

        internal override void Purge()
        {
            lock (Rx)
            {
                pending = null;
                base.Purge();
            }
        }

        internal override void Write(byte[] data)
        {
            lock (Rx)
            {
                pending = null;
                if (data.Length < 5 || data[0] != 0 || data[1] != data.Length || Checksum(data) != data[data.Length - 1]) return;
                byte hi = data[2], lo = data[3];
                byte[] body = data.Skip(4).Take(data.Length - 5).ToArray();
                if (hi == 0)
                {
                    switch (lo)
                    {
                        case 0x0C:
                            streaming = body.FirstOrDefault() == 1;
                            if (streaming)
                            {
                                StartStream();
                                return;    // the stream itself answers
                            }
                            break;
                        case 0x0D: Store("00 03", body); break;
                        case 0x11: date = body; break;
                        case 0x12: time = body; break;
                        case 0x00: case 0x01: case 0x02: case 0x03: case 0x05: case 0x06: case 0x07: case 0x13: break;
                        default: return;
                    }
                }
                else if (hi == 2 || hi == 4) Set(hi, lo, body);
                else if (hi != 1 && hi != 3) return;
                pending = data;
            }
        }

        /// <summary>Stores a Set, or does its work where it is more than a stored value.</summary>
        private void Set(byte hi, byte lo, byte[] body)
        {
            int index = body.Length > 0 ? body[0] : 0;
            switch (hi == 2 ? lo : -1)
            {
                case 0x08:
                    eeprom[(body[0] << 8) | body[1]] = body[2];
                    break;
                case 0x1E:
                    byte[] page = TedsPage(body[0]);
                    Array.Copy(body, 2, page, body[1] * 8, 8);
                    Store("01 1e", new[] { body[0] }.Concat(page).ToArray());
                    break;
                case 0x40:
                    Store("01 40", body.Take(1).Concat(body.Skip(2).Take(body[1])).ToArray());
                    break;
                case 0x41:
                    Store("01 40", body.Take(1).ToArray());
                    break;
                case 0x43:
                    logs[index] = new Log { Setup = body.Skip(1).Take(5).ToArray() };
                    LogState(index, body[6]);
                    break;
                case 0x44:
                    logs.Remove(index);
                    break;
                case 0x4D:
                    logs[index] = new Log { Setup = body.Skip(1).Take(5).ToArray() };
                    break;
                case 0x4E:
                    LogState(index, body[1]);
                    break;
                default:
                    if (body.Length > 0) Store(Op(hi - 1, lo), body);
                    break;
            }
        }

        /// <summary>Queues the reply to the pending request, sized for a read of count bytes.</summary>
        private void Flush(int count)
        {
            if (pending == null) return;
            byte[] request = pending;
            pending = null;
            byte hi = request[2], lo = request[3];
            byte[] args = request.Skip(4).Take(request.Length - 5).ToArray();
            int size = count - 5;
            byte[] reply;
            if (hi == 1 && lo == 0x42)
                reply = Frame(hi, lo, new byte[0]).Concat(LogData(args)).ToArray();
            else
                reply = Frame(hi, lo, Payload(hi, lo, args, size));
            foreach (byte b in reply) Rx.Enqueue(b);
        }

        /// <summary>The reply payload; size is what the read leaves for it (below 0: not known).</summary>
        private byte[] Payload(byte hi, byte lo, byte[] args, int size)
        {
            string op = Op(hi, lo);
            switch (op)
            {
                case "00 02": return new[] { (byte)(streaming ? 1 : 0) };
                case "00 05": return BigEndian((uint)Next("adc " + args.FirstOrDefault()), 4);
                case "00 06": return Encoder(Next("encoder"));
                case "00 07": return BigEndian((uint)Next("temperature"), 4);
                case "00 13": return BigEndian((uint)Next("adc " + args.FirstOrDefault()), 4).Concat(Encoder(Next("encoder"))).ToArray();
                case "01 04": return Get(op, args, 3).Concat(new byte[8]).Take(size < 0 ? 3 : size).ToArray();
                case "01 08": return Enumerable.Range((args[0] << 8) | args[1], args[2]).Select(a => eeprom.TryGetValue(a, out var b) ? b : (byte)0xFF).ToArray();
                case "01 1e": return TedsPage(args[0]);
                case "01 20":
                    byte[] connected = Get(op, args, 0);
                    return Fit(connected.Length > 0 ? connected : new[] { TedsConnected() }, size);
                case "01 3b": return Preamble(args[0]).Take(size < 0 ? 233 : size).ToArray();
                case "02 47": return Fit(new[] { TedsConnected() }, size);
            }
            return Fit(hi == 1 || hi == 3 || op == "00 03" ? Get(op, args, 0) : new byte[0], size);
        }

        /// <summary>The value a Get with these argument bytes reads; minLength zero bytes if none is stored.</summary>
        private byte[] Get(string op, byte[] args, int minLength)
        {
            Func<byte[], bool> matches = body => body.Length >= args.Length && body.Take(args.Length).SequenceEqual(args);
            int last = store.FindLastIndex(e => e.Key == op && matches(e.Value));
            if (last < 0) return new byte[minLength];
            byte[] hit = store[last].Value;
            // Values this one replaced are dropped here, where the argument length is known.
            store.RemoveAll(e => e.Key == op && e.Value != hit && e.Value.Length == hit.Length && matches(e.Value));
            return hit.Skip(args.Length).ToArray();
        }

        private byte TedsConnected() => (byte)(store.Any(e => e.Key == "01 1e") ? 1 : 0);

        /// <summary>A TEDS page (01/1E), 32 bytes from its first.</summary>
        private byte[] TedsPage(byte page) => Get("01 1e", new[] { page }, 0).Concat(new byte[32]).Take(32).ToArray();

        private void Store(string op, byte[] body) => store.Add(new KeyValuePair<string, byte[]>(op, body));

        private long Next(string list)
        {
            if (!lists.TryGetValue(list, out var values) || values.Length == 0) return 0;
            positions.TryGetValue(list, out int at);
            positions[list] = (at + 1) % values.Length;
            return values[at];
        }

        private static byte[] Encoder(long count) =>
            BigEndian((uint)Math.Max(count, 0), 2).Concat(BigEndian((uint)Math.Max(-count, 0), 2)).ToArray();

        /// <summary>Three bytes of an ADC value: bits 31–8 of a 32-bit value, or a 24-bit value.</summary>
        private static byte[] Adc24(long value) => BigEndian((uint)(value > 0xFFFFFF ? value >> 8 : value), 3);

        #region Streaming

        private void StartStream()
        {
            streaming = true;
            streamStart = clock.Elapsed.TotalSeconds;
            emitted = 0;
        }

        /// <summary>
        /// Queues every stream packet that has fallen due since streaming began, paced by channel
        /// 0's sampling rate: 4-byte packets (H M L C), or at the top rate 3-byte packets (H M C),
        /// at least two so that the converter can align them. A read takes all that is queued.
        /// </summary>
        private void Pump()
        {
            if (!streaming) return;
            int key = Get("03 1e", Get("01 0a", new byte[] { 0 }, 1).Take(1).ToArray(), 1)[0];
            bool top = hasTopRate && key == rates.Length - 1;
            long due = (long)((clock.Elapsed.TotalSeconds - streamStart) * (key < rates.Length ? rates[key] : rates[0]));
            if (due - emitted < (top ? 2 : 1)) return;
            long count = due - emitted;
            emitted = due;
            for (long i = 0; i < count; i++)
            {
                byte[] packet = top ? BigEndian((uint)(Next("adc 0") >> 16), 2) : Adc24(Next("adc 0"));
                int sum = top ? 0 : streamChecksumOffset;
                for (int j = 0; j < packet.Length; j++) sum += packet[j] * (j + 1);
                foreach (byte b in packet.Concat(new[] { (byte)sum })) Rx.Enqueue(b);
            }
        }

        #endregion

        #region Data logs

        private void LogState(int index, byte state)
        {
            if (!logs.TryGetValue(index, out var log)) return;
            if (state == 1 && log.Since == null)
            {
                log.Since = clock.Elapsed.TotalSeconds;
                log.Stamp = Clock();
            }
            else if (state == 0 && log.Since != null)
            {
                log.Samples = Samples(log);
                log.Since = null;
            }
        }

        private int Samples(Log log)
        {
            if (log.Since == null) return log.Samples;
            double hz = log.Setup[1] < RateCodes.Length ? RateCodes[log.Setup[1]] : 1;
            return (int)Math.Min((clock.Elapsed.TotalSeconds - log.Since.Value) * hz, MaxLogSamples);
        }

        /// <summary>The log's records: 3-byte ADC values of channel 0, or 4-byte encoder counts.</summary>
        private byte[] LogBytes(Log log)
        {
            bool encoder = log.Setup[2] == 4;
            long[] values = lists.TryGetValue(encoder ? "encoder" : "adc 0", out var v) && v.Length > 0 ? v : new long[1];
            return Enumerable.Range(0, Samples(log)).SelectMany(i => encoder ? Encoder(values[i % values.Length]) : Adc24(values[i % values.Length])).ToArray();
        }

        /// <summary>01/42 [log][start address, 4][length, 4]: the bytes asked for that the log holds.</summary>
        private byte[] LogData(byte[] args)
        {
            if (!logs.TryGetValue(args[0], out var log)) return new byte[0];
            int start = (int)BitConverter.ToUInt32(args.Skip(1).Take(4).Reverse().ToArray(), 0);
            int length = (int)BitConverter.ToUInt32(args.Skip(5).Take(4).Reverse().ToArray(), 0);
            return LogBytes(log).Skip(start).Take(length).ToArray();
        }

        /// <summary>The 244-byte preamble (233 read by the IHH505, all by SENSLOG Plus).</summary>
        private byte[] Preamble(int index)
        {
            var p = Enumerable.Repeat((byte)0xFF, 244).ToArray();
            if (!logs.TryGetValue(index, out var log))
            {
                p[0] = 0x3F;    // empty
                return p;
            }
            byte[] profile = { log.Setup[4] };
            Func<string, byte[], byte> one = (op, args) => Fit(Get(op, args, 1), 1)[0];
            p[0] = (byte)(log.Since == null ? 0x01 : 0x3E);    // OK, or write in progress
            Array.Copy(log.Stamp ?? Clock(), 0, p, 1, 9);
            p[10] = log.Setup[2];
            p[11] = log.Setup[1];
            p[12] = log.Setup[0];
            BigEndian((uint)(Samples(log) * (log.Setup[2] == 4 ? 4 : 3)), 4).CopyTo(p, 13);
            p[17] = log.Setup[3];
            Fit(Get("03 00", profile, 4), 4).CopyTo(p, 18);
            Fit(Get("03 02", profile, 0), 10).CopyTo(p, 22);
            Fit(Get("03 04", profile, 0), 10).CopyTo(p, 32);
            p[42] = one("03 0b", profile);
            p[43] = one("03 0c", profile);
            p[44] = one("03 12", new byte[] { log.Setup[4], 0 });
            p[45] = one("03 12", new byte[] { log.Setup[4], 1 });
            p[46] = one("03 17", profile);
            for (byte slot = 0; slot < 23; slot++)
            {
                byte[] point = { log.Setup[4], slot };
                Fit(Get("03 18", point, 4), 4).Reverse().ToArray().CopyTo(p, 47 + slot * 4);
                Fit(Get("03 19", point, 4), 4).CopyTo(p, 139 + slot * 4);
            }
            Fit(Get("03 13", profile, 2), 2).CopyTo(p, 231);
            p[233] = one("03 2a", profile);
            p[234] = one("03 2b", profile);
            p[235] = one("03 28", profile);
            return p;
        }

        /// <summary>
        /// The real-time clock as a log stamps it: month, weekday, day, year, 24-hour flag, pm,
        /// hour, minute, second, from the last 00/11 and 00/12 or else the host's time, in BCD.
        /// </summary>
        private byte[] Clock()
        {
            DateTime now = DateTime.Now;
            Func<int, byte> bcd = n => (byte)((n / 10 % 10) << 4 | n % 10);
            byte[] d = date ?? new[] { (byte)((int)now.DayOfWeek + 1), bcd(now.Month), bcd(now.Day), bcd(now.Year % 100) };
            byte[] t = time ?? new byte[] { 1, 0, bcd(now.Hour), bcd(now.Minute), bcd(now.Second) };
            return new[] { d[1], d[0], d[2], d[3] }.Concat(t).ToArray();
        }

        #endregion

        #region Bytes

        private static string Op(int hi, int lo) => hi.ToString("x2") + " " + lo.ToString("x2");

        private static byte Checksum(byte[] frame)
        {
            int sum = 0;
            for (int i = 0; i < frame.Length - 1; i++) sum += frame[i] * (i + 1);
            return (byte)sum;
        }

        private static byte[] Frame(byte hi, byte lo, byte[] payload)
        {
            byte[] frame = new byte[] { 0, (byte)(payload.Length + 5), hi, lo }.Concat(payload).Concat(new byte[1]).ToArray();
            frame[frame.Length - 1] = Checksum(frame);
            return frame;
        }

        /// <summary>Right-aligns a value in size bytes: leading zeros are added or high bytes cut.</summary>
        private static byte[] Fit(byte[] value, int size) =>
            size < 0 ? value : new byte[Math.Max(size - value.Length, 0)].Concat(value.Skip(Math.Max(value.Length - size, 0))).ToArray();

        private static byte[] BigEndian(uint value, int size) =>
            Enumerable.Range(0, size).Select(i => (byte)(value >> (8 * (size - 1 - i)))).ToArray();

        private static byte[] Padded(string text) => Encoding.ASCII.GetBytes(text).Concat(new byte[10]).Take(Math.Max(10, text.Length)).ToArray();

        private static byte[] Hex(string text) =>
            text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(h => Convert.ToByte(h, 16)).ToArray();

        private static double[] Numbers(string text) =>
            text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(n => n.StartsWith("0x") ? Convert.ToInt64(n.Substring(2), 16) : double.Parse(n, CultureInfo.InvariantCulture)).ToArray();

        /// <summary>A preset value: hex bytes, "float x", "uint x" or "text x".</summary>
        private static byte[] Value(string text)
        {
            string[] parts = text.Split(new[] { ' ' }, 2);
            switch (parts[0].ToLowerInvariant())
            {
                case "float": return BitConverter.GetBytes(float.Parse(parts[1], CultureInfo.InvariantCulture));
                case "uint": return BigEndian(uint.Parse(parts[1], CultureInfo.InvariantCulture), 4);
                case "text": return Encoding.ASCII.GetBytes(parts[1]);
                default: return Hex(text);
            }
        }

        #endregion
    }
}
