// Part of the stand-in for FTDI's D2XX driver (see FTDI.cs): not a real board. It simulates one of
// the older USB boards that CALMERA.USB_DLL talks to with packets [N, Size, Cmd, data..., 0xAA],
// for a device whose block in the device file says protocol = gen0. Keys of such a block:
//
//   board = USB220                 board type by name (USB100 ... IDC200) or number (0-19); without
//                                  it, the description if that names a board, else 0
//   hardware version = 1           } the version query's bytes
//   firmware version = 5           }
//   firmware date = 2011-07        } the year goes in four bits (2000-2015)
//   adc = 8390000, 8400000, -1500  raw readings, stepped through by the normal data request, the
//                                  fast data request and the loading-point capture ("adc 2 = ..."
//                                  for channel 2 alone); no list: the reading is unassigned
//   offset = 8386698               } what the offset and full-scale requests return (lists too)
//   full scale = 12530488          }
//   rpm = 1500, 1520               } rotation values (types 8, 11, 14); the angle lives in memory
//   angle = -90                    } 0x80-0x82 (type 8) or 0x2D-0x2F (11, 14), low byte first
//   display 0 = line 1 | line 2 | line 3 | line 4     LCD pages of a handheld (types 5, 10); the
//                                  Display/Back key steps to the next page
//   data log = 1200 3400; 1250 3380                   logged records, two values each (5, 10)
//   eeprom 0x6A = 5                the 16-bit word at an EEPROM address (low byte at the address)
//   channel 2 0x6A = 5             a byte of channel 2's registers (channel 0's are the EEPROM)
//   memory 0x23 = 34               a byte of the board's memory
//   teds 0x0010 = 7, teds 1 0x0010 = 7   a TEDS byte (of channel 0, of channel 1)
//   internal 3 = 4660              an internal register (24 bits)
//
// Numbers are decimal or 0x-hex. Unset EEPROM, register and TEDS bytes read 0xFF (erased). Each
// request is answered as it is written, one reply at a time; a second reply (reset, type 16
// settings) is queued once the first has been read. Setting a loading point stores the next
// reading; a fast-data request returns the samples due at the configured rate since the last one
// (or the last ADC setting), at most one packet's worth; page p is half p % 2 of channel p / 2's
// registers, and a back-up copies pages. Sensor configuration and load switch are only
// acknowledged (nothing reads them back). A bad frame gets the error reply 0x4E, an unknown
// command or one the board type lacks 0x4F, an argument out of range 0x4D.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;

namespace FTD2XX_NET
{
    internal class Gen0Board : SimulatedDevice
    {
        private static readonly string[] BoardNames =
        {
            "USB100", "USB110", "USB210", "USB220", "USB230", "IHH500", "USB120", "USB320", "USB410", "USB240",
            "IPM650", "USB520", "USB215", "ETH100", "USB530", "ITB100", "IDA100", "IDC100", "USB250", "IDC200"
        };

        // Sample period in ms for each rate setting 0-15.
        private static readonly double[] Periods = { 400, 100, 50, 40, 100.0 / 3, 20, 50.0 / 3, 12.5, 10, 20.0 / 3, 5, 4, 10.0 / 3, 2, 4.0 / 3, 1 };

        private readonly int type, hardware, firmware, firmwareDate;
        private readonly Dictionary<int, byte[]> files = new Dictionary<int, byte[]>();
        private readonly byte[] memory = new byte[256];
        private readonly Dictionary<(int, int), byte> teds = new Dictionary<(int, int), byte>();
        private readonly Dictionary<int, int> internals = new Dictionary<int, int>();
        private readonly Dictionary<string, int> steps = new Dictionary<string, int>();
        private readonly List<string> pages = new List<string>();
        private readonly List<int[]> log = new List<int[]>();
        private readonly Stopwatch clock = Stopwatch.StartNew();
        private double bufferStart;
        private int page;
        private byte[] pending;

        internal Gen0Board(Dictionary<string, string> settings) : base(settings)
        {
            string board = Setting("board", Description).Trim();
            type = int.TryParse(board, out int number) ? number : Math.Max(0, Array.FindIndex(BoardNames, b => b.Equals(board, StringComparison.OrdinalIgnoreCase)));
            hardware = Number(Setting("hardware version", "0"));
            firmware = Number(Setting("firmware version", "0"));
            var date = Setting("firmware date", "2000-01").Split('-', '/');
            firmwareDate = ((Number(date[0]) % 100) & 0x0F) << 4 | (date.Length > 1 ? Number(date[1]) & 0x0F : 0);

            foreach (var pair in Settings)
            {
                var words = pair.Key.Split(' ');
                var args = words.Skip(1).All(IsNumber) ? words.Skip(1).Select(Number).ToArray() : new int[0];
                switch (words[0])
                {
                    case "eeprom" when args.Length == 1: SetWord(0, args[0], Number(pair.Value)); break;
                    case "channel" when args.Length == 2: File(args[0])[args[1] & 0xFF] = (byte)Number(pair.Value); break;
                    case "memory" when args.Length == 1: memory[args[0] & 0xFF] = (byte)Number(pair.Value); break;
                    case "teds" when args.Length >= 1: teds[(args.Length == 2 ? args[0] : 0, args.Last())] = (byte)Number(pair.Value); break;
                    case "internal" when args.Length == 1: internals[args[0]] = Number(pair.Value); break;
                }
            }
            for (int i = 0; Settings.ContainsKey("display " + i); i++)
                pages.Add(Setting("display " + i, ""));
            foreach (var record in Setting("data log", "").Split(';', StringSplitOptions.RemoveEmptyEntries))
                log.Add(record.Split((char[])null, StringSplitOptions.RemoveEmptyEntries).Select(Number).ToArray());
            if (Settings.ContainsKey("angle"))
            {
                int at = type == 8 ? 0x80 : 0x2D, angle = Number(Setting("angle", "0"));
                for (int i = 0; i < 3; i++) memory[at + i] = (byte)(angle >> (8 * i));
            }
        }

        private bool Multi => type == 9 || type == 18;
        private bool Handheld => type == 5 || type == 10;

        internal override int Read(byte[] buffer, int count)
        {
            lock (Rx)
            {
                int n = base.Read(buffer, count);
                if (Rx.Count == 0 && pending != null)
                {
                    foreach (var b in pending) Rx.Enqueue(b);
                    pending = null;
                }
                return n;
            }
        }

        internal override void Purge()
        {
            lock (Rx)
            {
                base.Purge();
                pending = null;
            }
        }

        internal override void Write(byte[] data)
        {
            if (data.Length < 3) return;
            lock (Rx)
            {
                byte[] reply = data[1] == data.Length && data[data.Length - 1] == 0xAA
                    ? Answer(data[0], data[2], data.Skip(3).Take(data.Length - 4).ToArray())
                    : Frame(data[0], 0x4E, data[2]);
                foreach (var b in reply) Rx.Enqueue(b);
            }
        }

        private byte[] Answer(byte n, byte cmd, byte[] p)
        {
            bool channelForm = (cmd >= 0x30 && cmd <= 0x3E) || (cmd >= 0x50 && cmd <= 0x53) || (cmd >= 0x86 && cmd <= 0x8A && cmd != 0x88);
            int op = (cmd >= 0x30 && cmd <= 0x3A) || (cmd >= 0x50 && cmd <= 0x53) ? cmd - 0x10 : cmd;
            if (!Supports(cmd, op)) return Frame(n, 0x4F, cmd);
            int ch = 0;
            if (channelForm)
            {
                if (p.Length == 0) return Frame(n, 0x4E, cmd);
                ch = p[0];
                p = p.Skip(1).ToArray();
            }
            if (Length(op) < 0) return Frame(n, 0x4F, cmd);
            if (p.Length != Length(op)) return Frame(n, 0x4E, cmd);

            var f = File(ch);
            int points = type == 0 ? 20 : 16;
            switch (op)
            {
                case 0x01:
                case 0x26:
                case 0x27:
                case 0x60: case 0x61: case 0x63: case 0x64: case 0x65: case 0x66: case 0x67:
                    return Ack(n);
                case 0x20:
                    int serial = type == 0 ? 0x7B : 0x66;
                    (f[serial + 2], f[serial + 1], f[serial]) = (p[0], p[1], p[2]);
                    return Ack(n);
                case 0x23:
                    SetWord(0, p[0], p[1] << 8 | p[2]);
                    return Ack(n);
                case 0x24:
                    if (p[0] >= points) return Frame(n, 0x4D, cmd);
                    int at = (type == 9 && ch > 2 && (f[0x7F] & 0x40) != 0 ? 64 : 0) + 4 * p[0];
                    var reading = Reading(Next("adc", ch));
                    (f[at + 3], f[at + 2], f[at + 1], f[at]) = (reading[0], reading[1], reading[2], reading[3]);
                    return Ack(n);
                case 0x25:
                    if (p[0] >= points) return Frame(n, 0x4D, cmd);
                    SetWord(ch, (type == 0 ? 0x50 : 0x40) + 2 * p[0], p[1] << 8 | p[2]);
                    return Ack(n);
                case 0x28: f[type == 0 ? 0x78 : 0x60] = p[0]; return Ack(n);
                case 0x29:
                    f[type == 0 ? 0x7A : 0x64] = p[0];
                    bufferStart = clock.Elapsed.TotalMilliseconds;
                    return Ack(n);
                case 0x2A: memory[0x23] = p[0]; return Ack(n);
                case 0x2B: f[0x7E] = p[0]; return Ack(n);
                case 0x2C:
                case 0x2D:
                    if (p[0] > (op == 0x2C ? 8 : 2)) return Frame(n, 0x4D, cmd);
                    SetWord(0, op == 0x2C ? 0x98 + 2 * p[0] : 0xA4 + 2 * p[0], op == 0x2C ? p[1] << 8 | p[2] : p[1]);
                    pending = Frame(n, 0x45);
                    return Ack(n);
                case 0x3E: f[0x7F] = p[0]; return Ack(n);
                case 0x40: return Frame(n, cmd, Value(Reading(Next("offset", ch)), ch));
                case 0x41: return Frame(n, cmd, Value(Reading(Next("full scale", ch)), ch));
                case 0x42: return Frame(n, cmd, Value(Reading(Next("adc", ch)), ch));
                case 0x43: return FastData(n, cmd, ch);
                case 0x44: return Frame(n, 0x44, (byte)type, (byte)hardware, (byte)firmware, (byte)firmwareDate);
                case 0x45:
                    page = 0;
                    bufferStart = clock.Elapsed.TotalMilliseconds;
                    pending = Frame(0, 0x45);
                    return Ack(n);
                case 0x46:
                    var lines = (pages.Count == 0 ? "" : pages[page]).Split('|');
                    var text = string.Concat(Enumerable.Range(0, 4).Select(i => (i < lines.Length ? lines[i].Trim() : "").PadRight(16).Substring(0, 16)));
                    return Frame(n, 0x46, text.Select(c => (byte)c).ToArray());
                case 0x47:
                    internals.TryGetValue(p[0], out int register);
                    return Frame(n, 0x47, (byte)(register >> 16), (byte)(register >> 8), (byte)register);
                case 0x48:
                    int counter = p[0] << 8 | p[1];
                    if (counter >= log.Count) return Frame(n, 0x4D, cmd);
                    var record = log[counter].Concat(new[] { 0, 0 }).ToArray();
                    return Frame(n, 0x48, p[0], p[1], (byte)(record[0] >> 16), (byte)(record[0] >> 8), (byte)record[0],
                        (byte)(record[1] >> 16), (byte)(record[1] >> 8), (byte)record[1]);
                case 0x49: CopyPage(0, p[0]); return Ack(n);
                case 0x4A: CopyPage(p[0], 0); return Ack(n);
                case 0x59: CopyPage(p[0], p[1]); return Ack(n);
                case 0x5A: CopyPage(p[1], p[0]); return Ack(n);
                case 0x4B:
                    int angleAt = type == 8 ? 0x80 : 0x2D;
                    int rpm = Next("rpm", 0) ?? 0;
                    return Frame(n, 0x4B, memory[angleAt + 2], memory[angleAt + 1], memory[angleAt], (byte)(rpm >> 16), (byte)(rpm >> 8), (byte)rpm);
                case 0x62:
                    page = pages.Count == 0 ? 0 : (page + 1) % pages.Count;
                    return Ack(n);
                case 0x80: return Frame(n, 0x80, p[0], memory[p[0]]);
                case 0x81: memory[p[0]] = p[1]; return Ack(n);
                case 0x82: return Frame(n, 0x82, p[0], f[(p[0] + 1) & 0xFF], f[p[0]]);
                case 0x83: SetWord(0, p[0], p[1] << 8 | p[2]); return Ack(n);
                case 0x84:
                case 0x89:
                    return Frame(n, cmd, (channelForm ? new[] { (byte)ch } : new byte[0]).Concat(new[] { p[0], p[1], Teds(ch, p[0] << 8 | p[1]) }).ToArray());
                case 0x85:
                case 0x8A:
                    teds[(ch, p[0] << 8 | p[1])] = p[2];
                    return Ack(n);
                case 0x86: return Frame(n, 0x86, (byte)ch, p[0], f[p[0]]);
                case 0x87: f[p[0]] = p[1]; return Ack(n);
                case 0x88:
                    var bytes = new byte[129];
                    bytes[0] = p[0];
                    Array.Copy(File(p[0] / 2), p[0] % 2 * 128, bytes, 1, 128);
                    return Frame(n, 0x88, bytes);
                default:
                    return Frame(n, 0x4F, cmd);
            }
        }

        private bool Supports(byte cmd, int op)
        {
            bool channelCommand = (cmd >= 0x30 && cmd <= 0x3E) || (cmd >= 0x50 && cmd <= 0x5A) || cmd == 0x89 || cmd == 0x8A;
            if (channelCommand && !Multi) return false;
            switch (op)
            {
                case 0x23: case 0x46: case 0x48: return Handheld;
                case 0x2B: return type == 11 || type == 14;
                case 0x2C: case 0x2D: return type == 16;
                case 0x43: return SampleSize(0) > 0 && (cmd == 0x53) == Multi;
                case 0x4B: return type == 8 || type == 11 || type == 14;
                default: return op < 0x60 || op > 0x67 || Handheld;
            }
        }

        private static int Length(int op)
        {
            switch (op)
            {
                case 0x20: case 0x23: case 0x25: case 0x2C: case 0x83: case 0x85: case 0x8A: return 3;
                case 0x2D: case 0x48: case 0x59: case 0x5A: case 0x81: case 0x84: case 0x87: case 0x89: return 2;
                case 0x24: case 0x26: case 0x27: case 0x28: case 0x29: case 0x2A: case 0x2B: case 0x3E:
                case 0x47: case 0x49: case 0x4A: case 0x80: case 0x82: case 0x86: case 0x88: return 1;
                case 0x01: case 0x40: case 0x41: case 0x42: case 0x43: case 0x44: case 0x45: case 0x46: case 0x4B: return 0;
                default: return op >= 0x60 && op <= 0x67 ? 0 : -1;
            }
        }

        // The buffered samples since the last request, at the configured rate, as many as fit a packet.
        private byte[] FastData(byte n, byte cmd, int ch)
        {
            int rate = File(ch)[type == 0 ? 0x7A : 0x64] & 0x0F, size = SampleSize(rate);
            double now = clock.Elapsed.TotalMilliseconds;
            int due = (int)((now - bufferStart) / Periods[rate]), max = Math.Min(65, 251 / size), count = Math.Min(due, max);
            bufferStart = due > max ? now : bufferStart + count * Periods[rate];
            if (count == 0) return Ack(n);
            var body = new List<byte>();
            for (int i = 0; i < count; i++)
            {
                int value = (Next("adc", ch) ?? 0xFFFFFF) & 0xFFFFFF;
                if (Multi) body.Add((byte)ch);
                body.Add((byte)(value >> 16));
                body.Add((byte)(value >> 8));
                if (size - (Multi ? 1 : 0) == 3) body.Add((byte)value);
            }
            return Frame(n, cmd, body.ToArray());
        }

        // Bytes per fast-data sample: the value (3 bytes, or 2 at high rates) and on types 9 and 18 the channel.
        private int SampleSize(int rate)
        {
            switch (type)
            {
                case 1: case 2: case 3: case 6: case 7: case 11: case 12: case 13: case 16: case 17: case 19: return rate <= 13 ? 3 : 2;
                case 4: case 14: return rate <= 12 ? 3 : 2;
                case 8: return 3;
                case 9: case 18: return rate <= 13 ? 4 : 3;
                default: return 0;
            }
        }

        // Status byte and 24 bits: 2 positive, 1 negative (two's complement), 3 / 0 overflow, all 0xFF unassigned.
        private static byte[] Reading(int? value)
        {
            if (value == null) return new byte[] { 0xFF, 0xFF, 0xFF, 0xFF };
            if (value > 0xFFFFFF) return new byte[] { 3, 0, 0, 0 };
            if (value < -0xFFFFFF) return new byte[] { 0, 0xFF, 0xFF, 0xFF };
            int v = value.Value & 0xFFFFFF;
            return new byte[] { (byte)(value < 0 ? 1 : 2), (byte)(v >> 16), (byte)(v >> 8), (byte)v };
        }

        // Types 9 and 18 put the channel in place of the status byte.
        private byte[] Value(byte[] reading, int ch)
        {
            if (Multi) reading[0] = (byte)ch;
            return reading;
        }

        private int? Next(string key, int ch)
        {
            string name = Settings.ContainsKey(Key(key + " " + ch)) ? key + " " + ch : key;
            var values = Setting(name, "").Split(new[] { ',', ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(Number).ToArray();
            if (values.Length == 0) return null;
            steps.TryGetValue(name, out int step);
            steps[name] = step + 1;
            return values[step % values.Length];
        }

        private byte[] File(int ch)
        {
            if (!files.TryGetValue(ch, out var file))
                files[ch] = file = Enumerable.Repeat((byte)0xFF, 256).ToArray();
            return file;
        }

        private void SetWord(int ch, int address, int value)
        {
            File(ch)[address & 0xFF] = (byte)value;
            File(ch)[(address + 1) & 0xFF] = (byte)(value >> 8);
        }

        // Page p is half p % 2 of register file p / 2: pages 0 and 1 are the EEPROM (channel 0's registers).
        private void CopyPage(int from, int to) => Array.Copy(File(from / 2), from % 2 * 128, File(to / 2), to % 2 * 128, 128);

        private byte Teds(int ch, int address) => teds.TryGetValue((ch, address), out byte value) ? value : (byte)0xFF;

        private static byte[] Ack(byte n) => Frame(n, 0x01);

        private static byte[] Frame(byte n, int cmd, params byte[] body) =>
            new[] { n, (byte)(body.Length + 4), (byte)cmd }.Concat(body).Concat(new byte[] { 0xAA }).ToArray();

        private static bool IsNumber(string text) => int.TryParse(text.TrimStart('-'), out _) || text.StartsWith("0x");

        private static int Number(string text)
        {
            text = text.Trim();
            bool negative = text.StartsWith("-");
            if (negative) text = text.Substring(1);
            int value = text.StartsWith("0x", StringComparison.OrdinalIgnoreCase)
                ? int.Parse(text.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
                : int.Parse(text, CultureInfo.InvariantCulture);
            return negative ? -value : value;
        }
    }
}
