/*
 * Stands in for a firmware-version-2 instrument using only in-memory state. OpenPort does nothing,
 * and readings come from fields, canned arrays or values the caller has set. A caller assigns
 * ModelNumber and then calls CreateDeviceType. That call seeds activeCalibrationProfiles for the
 * model, builds a device whose factory wraps this object, and derives the BLHToADC table that
 * NormalDataRequest reads according to CurrentBLHClick. Profile getters and setters then read and
 * write those profiles, and SetDeviceChannelSelectedProfile swaps profiles in and out of
 * cachedCalibrationProfiles. For streaming, RunPreStreamingOperations resets counter and the
 * interface ReadBufferData returns fixed byte blocks; many other members return zeros or
 * constants, or throw NotImplementedException.
 */
namespace ALDEVIA.DeviceCommunication
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;
    using ALDEVIA.CommonEnums;
    using ALDEVIA.Devices;
    using ALDEVIA.EventArgExtensions;

    internal class MockFirmwareVersion2CommunicationInterface : DeviceCommunicationInterface, IFirmwareVersion2CommunicationInterface
    {
        /// <summary>
        /// Maps each BLHClick step to a simulated ADC count. It stays null until CreateDeviceType
        /// calls GenerateVirtualBLH, so NormalDataRequest throws NullReferenceException if called
        /// before that.
        /// </summary>
        private Dictionary<BLHClick, uint> BLHToADC;
        /// <summary>
        /// Selects which BLHToADC entry NormalDataRequest returns. The default, Two, yields the top
        /// entry, which is the ADC value of the last calibration point.
        /// </summary>
        public BLHClick CurrentBLHClick { get; set; } = BLHClick.Two;

        /// <summary>
        /// Profiles keyed by the int that most accessors receive as profile or channelNumber,
        /// seeded by CreateDeviceType. The key need not equal the profile's ChannelNumber: the USB
        /// setup stores ChannelNumber 1 under key 2.
        /// </summary>
        public Dictionary<int, CalibrationProfile> activeCalibrationProfiles = new Dictionary<int, CalibrationProfile>();

        /// <summary>
        /// Holds profiles that SetDeviceChannelSelectedProfile has switched out of a channel, so a
        /// later selection of the same ProfileNumber restores them with their edits. A cached entry
        /// with a matching ProfileNumber is removed before a new one is added.
        /// </summary>
        public List<CalibrationProfile> cachedCalibrationProfiles = new List<CalibrationProfile>();

        public string FirmwareDate { get; set; } = "11/11/11";

        public string HardWareVersion { get; set; } = "0";

        public string ItemNumber { get; set; } = "FSH04454";

        /// <summary>
        /// GetDeviceMaximumNumberOfChannels returns this value as set. CreateDeviceType does not
        /// update it, so a QIA131 mock seeded with 9 channel profiles still reports 1 unless the
        /// caller assigns it.
        /// </summary>
        public int MaximumNumberOfChannels { get; set; } = 1;

        public int MaximumNumberOfProfiles { get; set; } = 1;

        public string FirmwareVersionWithoutPatch { get; set; } = "1.1";

        public string FirmwareVersionWithPatch { get; set; } = "1.1.1";

        /// <summary>
        /// Backing store for SDDIF and GDDIF, pre-seeded so that IO numbers 0 to 3 read 0 before
        /// any write.
        /// </summary>
        private Dictionary<int, int> ioFunctions = new Dictionary<int, int>()
        {
            {0, 0 },
            {1, 0 },
            {2, 0 },
            {3, 0},
        };

        /// <summary>
        /// When true, SetProfileXSamplingRate drops its write without an exception, so a later
        /// GetProfileXSamplingRate still returns the old rate. SetDoFailState toggles it.
        /// </summary>
        private bool willFail = false;

        private int adcTracker;

        /// <summary>
        /// Sample store filled by GenerateSineWave. SetupADCCounter replaces this 10001-entry array
        /// with a 4-entry one for the USB models.
        /// </summary>
        private uint[] SineWaveBuffer = new uint[10001];

        public int SystemStreamState = 0;

        /// <summary>
        /// Placed ahead of theRestOfBufferData only when the interface ReadBufferData runs with
        /// counter at 0.
        /// </summary>
        byte[] initialBUfferData = new byte[] { 0, 5, 0, 12, 58 };

        /// <summary>
        /// Returned alone by ReadBufferData when counter is nonzero, and by
        /// RunPostStreamingOperations. The field's own array is handed out, not a copy, so a caller
        /// writing into it changes what later calls return.
        /// </summary>
        byte[] theRestOfBufferData = new byte[] { 12, 58, 0x72, 0xFC, 0x2B, 0xEB, 0x72, 0xFD, 0x4F, 0x3E, 0x72, 0xFC, 0x3B, 0x1B, 0x72, 0xF8 };

        /// <summary>
        /// Shared by every profile: GetProfileXEncoderSamplingRate and
        /// SetProfileXEncoderSamplingRate read and write this one value whatever profile they are
        /// given.
        /// </summary>
        public int EncoderSamplingRate { get; set; } = 1;

        public int TEDSTempalteToUse { get; set; } = 35;

        /// <summary>
        /// Passes systemIndex and baudRate to the base constructor and builds nothing else.
        /// Profiles and BLHToADC stay empty until CreateDeviceType runs, and ModelNumber must be
        /// assigned before that call.
        /// </summary>
        public MockFirmwareVersion2CommunicationInterface(int systemIndex, int baudRate = 1000000) : base(systemIndex, baudRate)
        {
        }

        /// <summary>
        /// Splits the range between the first profile's first and last calibration points, taken in
        /// list order, into five steps at 0, 25, 50, 75 and 100 percent. With the seeded two-point
        /// list (0 and 5000) this gives Zero 0, Zero_p_5 1250, One 2500, One_p_5 3750 and Two 5000.
        /// When the first profile is the USB four-point one (0 to 6000), it gives 0, 1500, 3000,
        /// 4500 and 6000.
        /// </summary>
        private void GenerateVirtualBLH()
        {
            // The table is rebuilt from scratch on each call, so it reflects the points as they
            // stand at that moment.
            this.BLHToADC = new Dictionary<BLHClick, uint>();
            // First() throws InvalidOperationException when no profile exists, which is the case
            // on a fresh instance after CreateDeviceType for QIA122 or an unmatched model. The
            // list's last element is taken as high whatever its ADC value.
            var high = activeCalibrationProfiles.First().Value.DigitalCalibrationPoints.Last().ADCValue;
            var low = activeCalibrationProfiles.First().Value.DigitalCalibrationPoints.First().ADCValue;
            this.BLHToADC.Add(BLHClick.Zero, low);
            // The subtraction is uint arithmetic, so in the default unchecked context a last ADC
            // value below the first would wrap to a large number before scaling. The cast
            // truncates the double result, so 3999.9 would become 3999.
            this.BLHToADC.Add(BLHClick.One, (uint)((high - low) * 0.5 + low));
            this.BLHToADC.Add(BLHClick.Two, high);
            this.BLHToADC.Add(BLHClick.Zero_p_5, (uint)((high - low) * 0.25 + low));
            this.BLHToADC.Add(BLHClick.One_p_5, (uint)((high - low) * 0.75 + low));
        }
        /// <summary>
        /// OpenPort leaves this unchanged, so it reads false until a caller sets it, and ClosePort
        /// only resets it.
        /// </summary>
        public override bool PortIsOpen { get; set; } = false;
        public override void ClosePort()
        {
            PortIsOpen = false;
        }

        /// <summary>
        /// Reads ModelNumber, seeds activeCalibrationProfiles for that model, builds the matching
        /// device, then derives BLHToADC from the seeded points. Seeding uses Dictionary.Add, so a
        /// second call on the same instance throws ArgumentException for a key that is already
        /// present. A null or unlisted model matches no case: the method then returns null if
        /// profiles exist from an earlier call, and otherwise throws in GenerateVirtualBLH.
        /// </summary>
        public override Device CreateDeviceType()
        {
            string deviceModelNumber = this.GetDeviceModelNumber();
            Device device = null;
            switch (deviceModelNumber)
            {
                case "QIA123":
                    {
                        this.SetupProfiles(1, 1);
                        device = new DeviceQIA123(new DeviceQIA123Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "QIA124":
                    {
                        this.SetupProfiles(1, 1);
                        device = new DeviceQIA124(new DeviceQIA124Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "QIA128":
                    {
                        this.SetupProfiles(1, 1);
                        device = new DeviceQIA128(new DeviceQIA128Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "IDC150":
                    {
                        this.SetupProfiles(1, 1);
                        device = new DeviceQIA128(new DeviceQIA128Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "QIA131":
                    {
                        // Adds nine channel profiles under keys 0 to 8, all holding the same
                        // two-point list.
                        this.SetupProfiles(9, 6);
                        device = new DeviceQIA131(new DeviceQIA131Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "QIA132":
                    {
                        this.SetupProfiles(1, 1);
                        device = new DeviceQIA132(new DeviceQIA132Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "IDC250":
                    {
                        this.SetupProfiles(5, 15);
                        device = new DeviceIDC250(new DeviceIPM505Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "QIA125":
                    {
                        this.SetupProfiles(3, 3);
                        device = new DeviceQIA125(new DeviceQIA125Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "QTA144":
                    {
                        this.SetupProfiles(1, 1);
                        device = new DeviceQTA144(new DeviceQTA144Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "IAA105":
                    {
                        this.SetupProfiles(1, 16);
                        device = new DeviceIAA105(new DeviceIAA105Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                // USB220 and USB225 take the same path. They get two profiles from
                // SetupUSB225Profiles, a 4-sample buffer matching the four-point profile's ADC
                // values, and a DeviceUSB225 built with the Gen1 factory.
                case "USB220":
                    {
                        this.SetupUSB225Profiles();
                        this.SetupADCCounter();
                        device = new DeviceUSB225(new DeviceUSB220Gen1Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                case "USB225":
                    {
                        this.SetupUSB225Profiles();
                        this.SetupADCCounter();
                        device = new DeviceUSB225(new DeviceUSB220Gen1Factory(this), this.GetInstrumentSerialNumber(), this.GetDeviceModelNumber());
                        break;
                    }
                // Seeds nothing and leaves device null, so GenerateVirtualBLH below depends on
                // profiles left by an earlier call.
                case "QIA122":
                    {
                        break;
                    }
            }
            // Runs after the switch because it reads the calibration points the chosen case has
            // just added.
            GenerateVirtualBLH();
            return device;
        }

        /// <summary>
        /// The four samples equal the ADC values of the USB four-point profile (0, 2500, 3900 and
        /// 6000), one sample per calibration point.
        /// </summary>
        private void SetupADCCounter()
        {
            SineWaveBuffer = new uint[4];
            SineWaveBuffer[0] = 0;
            SineWaveBuffer[1] = 2500;
            SineWaveBuffer[2] = 3900;
            SineWaveBuffer[3] = 6000;
        }

        /// <summary>
        /// Arms or disarms the dropped-write behaviour, which only SetProfileXSamplingRate checks.
        /// </summary>
        internal void SetDoFailState(bool doFail)
        {
            willFail = doFail;
        }

        /// <summary>
        /// Adds one profile per channel under keys 0 to count-1, with ChannelNumber equal to the
        /// key. Every profile gets the same fheSensorPoints list instance, so a point added,
        /// removed or edited through one profile appears in all of them.
        /// </summary>
        private void SetupProfiles(int numberOfChannels, int numberOfProfiles)
        {
            List<LoadingPoint> fheSensorPoints = new List<LoadingPoint>()
            {
                new LoadingPoint()
                {
                    // Point 0 sits at zero load and ADC 0, and point 1 at load 5 and ADC 5000.
                    // GenerateVirtualBLH takes these two values as its low and high ends.
                    PointIndex = 0,
                    Load = 0.0f,
                    ADCValue = 0 
                },

                 new LoadingPoint()
                {
                    PointIndex = 1,
                    Load = 5.0f,
                    ADCValue = 5000 
                }
             };

            for (int i = 0; i < numberOfChannels; i++)
            {
                this.activeCalibrationProfiles.Add(i, new CalibrationProfile(i)
                {
                    ChannelNumber = i,
                    NumberOfLoadingPoints = 2,
                    DigitalCalibrationPoints = fheSensorPoints
                });
            }
        }

        /// <summary>
        /// Adds two profiles under keys 0 and 2, with ChannelNumber 0 and 1. Code that indexes
        /// activeCalibrationProfiles by channel number 1 gets KeyNotFoundException, while
        /// GetDeviceChannelSelectedProfile, which searches by ChannelNumber, finds key 2.
        /// </summary>
        private void SetupUSB225Profiles()
        {
            List<LoadingPoint> subOzSensorPoints = new List<LoadingPoint>()
            {
                new LoadingPoint()
                {
                    // Four points with loads 0 to 15 in steps of 5 but unequal ADC steps of 2500,
                    // 1400 and 2100, so load is not linear in ADC.
                    PointIndex = 0,
                    Load = 0.0f,
                    ADCValue = 0
                },

                 new LoadingPoint()
                {
                    PointIndex = 1,
                    Load = 5.0f,
                    ADCValue = 2500
                },
                new LoadingPoint()
                {
                    PointIndex = 2,
                    Load = 10.0f,
                    ADCValue = 3900
                },
                new LoadingPoint()
                {
                    PointIndex = 3,
                    Load = 15.0f,
                    ADCValue = 6000
                },
             };

            List<LoadingPoint> subFourozSensorPoints = new List<LoadingPoint>()
            {
                new LoadingPoint()
                {
                    // Repeats the first two points of the four-point list, ending at load 5 and
                    // ADC 2500.
                    PointIndex = 0,
                    Load = 0.0f,
                    ADCValue = 0
                },

                 new LoadingPoint()
                {
                    PointIndex = 1,
                    Load = 5.0f,
                    ADCValue = 2500
                }
             };

            //Sub 0z sensor
            this.activeCalibrationProfiles.Add(0, new CalibrationProfile(0)
            {
                ChannelNumber = 0,
                NumberOfLoadingPoints = 4,
                DigitalCalibrationPoints = subOzSensorPoints
            });

            //4oz sensor
            this.activeCalibrationProfiles.Add(2, new CalibrationProfile(2)
            {
                ChannelNumber = 1,
                NumberOfLoadingPoints = 2,
                DigitalCalibrationPoints = subFourozSensorPoints
            });
        }

        /// <summary>
        /// Formats the stored uint, so SetInstrumentSerialNumber("00123") reads back as "123".
        /// </summary>
        public override string GetInstrumentSerialNumber() => this.InstrumentSerialNumber.ToString();

        public override string GetFirmwareMonth() => "07";

        public override string GetFirmwareVersion() => "1.0.0";

        public override string GetFirmwareYear() => "2023";

        public override string GetHardwareVersion() => "001";

        public override void OpenPort()
        {

        }

        /// <summary>
        /// uint.Parse throws FormatException for text that is not a number, and OverflowException
        /// for a value outside the uint range.
        /// </summary>
        public override void SetInstrumentSerialNumber(string serialNumber)
        {
            this.InstrumentSerialNumber = uint.Parse(serialNumber);
        }

        /// <summary>
        /// Throws, whereas TestSlaveActivityInquiry returns true.
        /// </summary>
        public override bool SlaveActivityInquiry()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Swaps a channel's active profile. The outgoing profile goes into
        /// cachedCalibrationProfiles, and the requested number is then looked up there: a hit
        /// reactivates that cached object with its earlier edits, and a miss creates a fresh
        /// two-point profile. For example, with channel 0 on profile A, selecting B caches A and
        /// creates B; selecting A again caches B and restores the cached A. channelNumber is a
        /// dictionary key, so an absent key throws KeyNotFoundException.
        /// </summary>
        internal override void SetDeviceChannelSelectedProfile(int channelNumber, int profileNumber)
        {
            // The outgoing profile is cached before the lookup below, so selecting the profile
            // that is already active finds it in the cache and keeps it.
            var pair = cachedCalibrationProfiles.FirstOrDefault(x => x.ProfileNumber == this.activeCalibrationProfiles[channelNumber].ProfileNumber);
            if (pair != null)
            {
                this.cachedCalibrationProfiles.Remove(pair);
            }
            this.cachedCalibrationProfiles.Add(this.activeCalibrationProfiles[channelNumber]);
            var cachedProfile = this.cachedCalibrationProfiles.FirstOrDefault(x => x.ProfileNumber == profileNumber);

            if (cachedProfile != null)
            {
                // The reactivated profile is the same instance still held in the cache, so later
                // edits made through the channel also reach the cached entry.
                this.activeCalibrationProfiles[channelNumber] = cachedProfile;
            }
            else
            {
                // A new profile gets load 200 at ADC 5000, unlike the load of 5 used by the seeded
                // profiles. It enters the cache only when the channel is switched away again.
                List<LoadingPoint> newSensorPoints = new List<LoadingPoint>()
                {
                    new LoadingPoint()
                    {
                        PointIndex = 0,
                        Load = 0.0f,
                        ADCValue = 0
                    },

                     new LoadingPoint()
                    {
                        PointIndex = 1,
                        Load = 200.0f,
                        ADCValue = 5000
                    }
                 };

                this.activeCalibrationProfiles[channelNumber] = new CalibrationProfile(profileNumber)
                {
                    ChannelNumber = channelNumber,
                    NumberOfLoadingPoints = 2,
                    DigitalCalibrationPoints = newSensorPoints
                };
            }

           
        }

        internal override void SetCurrentProfileNumber(int profileNumber)
        {
        }

        public int NextPacketNumber { get; set; }

        public int TimeoutForCommands { get; set; }

        public event CommunicationFailedEventHandler CommunicationFailed;

        public delegate void CommunicationFailedEventHandler(object sender, EventArgs e);

        public event EventHandler<LogDownloadUpdateEventArgs> LogDownloadUpdate;

        /// <summary>
        /// The indexer adds a new key when ioNumber is outside 0 to 3, while GDDIF throws
        /// KeyNotFoundException for keys that were never set.
        /// </summary>
        public void SDDIF(int ioNumber, int keyToSet)
        {
            ioFunctions[ioNumber] = keyToSet;
        }

        public int DACOutputState { get; set; }

        public void SetDACOutputState(int value)
        {
            this.DACOutputState = value;
        }

        public void SetDeviceChannelState(int channelNumber, int state)
        {

        }

        /// <summary>
        /// Replaces the point with the same PointIndex and Direction, or appends it if none exists.
        /// The new point always goes to the end of the list, which changes which points
        /// GenerateVirtualBLH would take as first and last. For profiles seeded by SetupProfiles
        /// the list is shared, so the change appears on every channel.
        /// </summary>
        public void SetDigitalCalibrationPoint(LoadingPoint pointValues, int numberOfLoadingPoints, int profile)
        {
            var loadedPoint = activeCalibrationProfiles[profile].DigitalCalibrationPoints.FirstOrDefault(x => x.PointIndex == pointValues.PointIndex && x.Direction == pointValues.Direction);
            if (loadedPoint != null)
            {
                this.activeCalibrationProfiles[profile].DigitalCalibrationPoints.Remove(loadedPoint);
            }

            this.activeCalibrationProfiles[profile].DigitalCalibrationPoints.Add(pointValues);
        }

        /// <summary>
        /// Stores the offset that GetProfileXDigitalToAnalogOffsetValue returns. The similarly
        /// named SetProfileXDigitalToAnalogOffsetValue throws instead.
        /// </summary>
        public void SetProfileDigitalToAnalogOffsetValue(int profile, int offset)
        {
            this.activeCalibrationProfiles[profile].DigitalToAnalogOffsetValue = offset;
        }

        /// <summary>
        /// Alarm settings are not kept: the alarm setters discard their arguments and the alarm
        /// getters return 0.
        /// </summary>
        public void SetProfileXAlarmXLimit(int profile, int alarmNumber, int limit)
        {
        }

        public void SetProfileXAlarmXState(int profile, int alarmNumber, int state)
        {
        }

        public void SetProfileXAlarmXThreshold(int profile, int alarmNumber, uint threshold, int thresholdNumber)
        {
        }

        /// <summary>
        /// Like the other profile setters here, this writes to the profile stored under the given
        /// key. An absent key throws KeyNotFoundException and nothing is stored.
        /// </summary>
        public void SetProfileXAveragingState(int profile, int value)
        {
            this.activeCalibrationProfiles[profile].AveragingState = value;
        }

        public void SetProfileXAveragingWeight(int profile, int value)
        {
            this.activeCalibrationProfiles[profile].AveragingWeight = value;
        }

        public void SetProfileXCurrentInput(int profile, int key)
        {
            this.activeCalibrationProfiles[profile].CurrentInput = key;
        }

        public void SetProfileXDACOutputRange(int profile, int key)
        {
            this.activeCalibrationProfiles[profile].DACOutputRange = key;
        }

        public void SetProfileXDigitalToAnalogCalibrationValueAtPointX(uint bitCount, int loadingPoint, int profile, CalibrationDirections direction, int numberOfLoadingPoints)
        {
        }

        public void SetProfileXDigitalToAnalogGainValueAtPointX(float gain, int loadingPoint, int profile, int direction, int numberOfLoadingPoints)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// direction indexes the profile's Span array, so it must lie inside that array's bounds.
        /// </summary>
        public void SetProfileXDirectionXSpan(int currentProfile, int direction, uint value)
        {
            this.activeCalibrationProfiles[currentProfile].Span[direction] = value;
        }

        public void SetProfileXFilterMode(int profile, int value)
        {
            this.activeCalibrationProfiles[profile].FilterMode = value;
        }

        public void SetProfileXNumberOfLoadingPoints(int profile, int numberOfLoadingPoints)
        {
            this.activeCalibrationProfiles[profile].NumberOfLoadingPoints = numberOfLoadingPoints;
        }

        public void SetProfileXUnitOfMeasure(int value, int profile)
        {
            this.activeCalibrationProfiles[profile].UnitOfMeasure = value;
        }

        public void StartLinearization(int profile)
        {
            this.activeCalibrationProfiles[profile].LinearizationIsEnabled = true;
        }

        public void StopLinearization(int profile)
        {
            this.activeCalibrationProfiles[profile].LinearizationIsEnabled = false;
        }

        /// <summary>
        /// Where() followed by First() throws InvalidOperationException when no point matches the
        /// index and direction, whereas the ADC update below appends a missing point. isClockwise
        /// true matches Positive and false matches Negative.
        /// </summary>
        public void UpdateDigitalCalibrationLoadValue(int pointIndex, float loadValue, bool isClockwise, int numberOfLoadingPoints, int profile)
        {
            var pointToChange = activeCalibrationProfiles[profile].DigitalCalibrationPoints.Where(x => x.PointIndex == pointIndex && x.Direction == (isClockwise ? CalibrationDirections.Positive : CalibrationDirections.Negative)).First();
            pointToChange.Load = loadValue;
        }

        /// <summary>
        /// A found point is changed in place but removed and re-added, so it moves to the end of
        /// the list. A missing point is appended with the default Load.
        /// </summary>
        public void UpdateDigitalCalibrationPointADCValue(int pointIndex, uint ADCValue, bool isClockwise, int numberOfLoadingPoints, int profile)
        {
            var loadedPoint = activeCalibrationProfiles[profile].DigitalCalibrationPoints.FirstOrDefault(x => x.PointIndex == pointIndex && x.Direction == (isClockwise ? CalibrationDirections.Positive : CalibrationDirections.Negative));
            if (loadedPoint != null)
            {
                activeCalibrationProfiles[profile].DigitalCalibrationPoints.Remove(loadedPoint);
                loadedPoint.ADCValue = ADCValue;
                activeCalibrationProfiles[profile].DigitalCalibrationPoints.Add(loadedPoint);
            }
            else
            {
                var newLoad = new LoadingPoint()
                {
                    PointIndex = pointIndex,
                    ADCValue = ADCValue,
                    Direction = isClockwise ? CalibrationDirections.Positive : CalibrationDirections.Negative
                };

                activeCalibrationProfiles[profile].DigitalCalibrationPoints.Add(newLoad);
            }
        }

        public int GDDIF(int ioNumber)
        {
            return ioFunctions[ioNumber];
        }

        public double TemperatureReading { get; set; }
        public double GetBoardTemperatureReading()
        {
            return TemperatureReading;
        }

        public uint GetChannelConversionReading(int channelNumber)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Returns a new default point on each call;
        /// SetProfileXDigitalToAnalogCalibrationValueAtPointX stores nothing that could be read
        /// back.
        /// </summary>
        public DACCalibrationPoint GetDACCalibrationPoint(int loadingPoint, CalibrationDirections direction, int profile, int numberOfLoadingPoints)
        {
            return new DACCalibrationPoint();
        }

        public int GetDACOutputState() => DACOutputState;

        public double GetDeviceChannelExcitationCurrentADC(int channelNumber)
        {
            throw new NotImplementedException();
        }

        public int GetDeviceChannelState(int channelNumber)
        {
            throw new NotImplementedException();
        }

        public string GetDeviceFirmwareDate() => this.FirmwareDate;

        public string GetDeviceHardwareVersion() => this.HardWareVersion;

        public string GetDeviceItemNumber() => this.ItemNumber;

        internal override int GetDeviceMaximumNumberOfChannels() => this.MaximumNumberOfChannels;

        internal override int GetDeviceMaximumNumberOfProfiles() => this.MaximumNumberOfProfiles;
        public string ModelNumber { get; set; }
        /// <summary>
        /// CreateDeviceType switches on this value. ModelNumber has no initial value, so it is null
        /// until assigned.
        /// </summary>
        internal override string GetDeviceModelNumber() => this.ModelNumber;

        public float OutputSwitch { get; set; }
        public float GetDeviceOutputSwitch()
        {
            return OutputSwitch;
        }

        /// <summary>
        /// A missing point comes back as a placeholder with ADCValue uint.MaxValue and Load
        /// float.MaxValue, carrying the requested index and direction, rather than as null. A found
        /// point is the stored object itself, so changing it changes the profile.
        /// </summary>
        public LoadingPoint GetDigitalCalibrationPoint(int profile, int loadingPoint, int direction, int numberOfLoadingPoints)
        {
            var selectedPoint = activeCalibrationProfiles[profile].DigitalCalibrationPoints.FirstOrDefault(x => x.PointIndex == loadingPoint && x.Direction == (CalibrationDirections)direction);
            if (selectedPoint == null)
            {
                return new LoadingPoint() { ADCValue = uint.MaxValue, Load = float.MaxValue, Direction = (CalibrationDirections)direction, PointIndex = loadingPoint };
            }
            else
            {
                return selectedPoint;
            }
        }

        public string GetFirmwareVersionWithoutPatch() => this.FirmwareVersionWithoutPatch;

        public string GetFirmwareVersionWithPatch() => this.FirmwareVersionWithPatch;

        public uint InstrumentSerialNumber { get; set; }

        public int GetProfileXAlarmXLimit(int profile, int alarmNumber)
        {
            return 0;
        }

        public int GetProfileXAlarmXState(int profile, int alarmNumber)
        {
            return 0;
        }

        public uint GetProfileXAlarmXThreshold(int profile, int alarmNumber, int thresholdNumber)
        {
            return 0;
        }

        public int GetProfileXAveragingState(int profile)
        {
            return this.activeCalibrationProfiles[profile].AveragingState;
        }

        public int GetProfileXAveragingWeight(int profile)
        {
            return this.activeCalibrationProfiles[profile].AveragingWeight;
        }

        public int GetProfileXCurrentInput(int profile)
        {
            return this.activeCalibrationProfiles[profile].CurrentInput;
        }

        public int GetProfileXDACOutputRange(int profile)
        {
            return this.activeCalibrationProfiles[profile].DACOutputRange;
        }

        public float GetProfileXDigitalToAnalogOffsetValue(int profile)
        {
            return this.activeCalibrationProfiles[profile].DigitalToAnalogOffsetValue;
        }

        /// <summary>
        /// Offset is indexed by the int direction. Its values come from
        /// SetProfileXDirectionXOffset.
        /// </summary>
        public uint GetProfileXDirectionXOffset(int currentProfile, int direction)
        {
            return this.activeCalibrationProfiles[currentProfile].Offset[direction];
        }

        public uint GetProfileXDirectionXSpan(int currentProfile, int direction)
        {
            return this.activeCalibrationProfiles[currentProfile].Span[direction];
        }

        public int GetProfileXFilterMode(int profile)
        {
            return this.activeCalibrationProfiles[profile].FilterMode;
        }

        /// <summary>
        /// Maps the flag set by StartLinearization and StopLinearization to 1 or 0.
        /// </summary>
        public int GetProfileXLinearizationState(int profile)
        {
            return this.activeCalibrationProfiles[profile].LinearizationIsEnabled == true ? 1 : 0;
        }

        public int GetProfileXNumberOfLoadingPoints(int profile)
        {
            return this.activeCalibrationProfiles[profile].NumberOfLoadingPoints;
        }

        public int GetProfileXOffsetOutputRange(int currentProfile)
        {
            return this.activeCalibrationProfiles[currentProfile].AnalogOffsetOutputRange;
        }

        /// <summary>
        /// Returns 0 regardless of the ProfileNumber set through SetProfileXProfileNumber.
        /// </summary>
        public int GetProfileXProfileNumber(int profile)
        {
            return 0;
        }

        public int samplingRate { get; set; }

        public override int GetProfileXSamplingRate(int currentProfile)
        {
            return this.activeCalibrationProfiles[currentProfile].SamplingRate;
        }

        /// <summary>
        /// Reverses SetProfileXSensorSerialNumber: 4021 is stored as the string "4021" and parsed
        /// back to 4021.
        /// </summary>
        public override uint GetProfileXSensorSerialNumber(int currentProfile)
        {
            return uint.Parse(this.activeCalibrationProfiles[currentProfile].SensorSerialNumber);
        }

        public int GetProfileXSpanOutputRange(int currentProfile)
        {
            return this.activeCalibrationProfiles[currentProfile].AnalogSpanOutputRange;
        }

        public int GetProfileXUnitOfMeasure(int profile)
        {
            return this.activeCalibrationProfiles[profile].UnitOfMeasure;
        }

        public int GetSystemPowerSaveState()
        {
            return 0;
        }

        /// <summary>
        /// Ignores channelNumber, so every channel reads the ADC value of the current BLHClick
        /// step, for example 2500 for One with the seeded 0 to 5000 points. BLHToADC must already
        /// exist, so CreateDeviceType has to run first.
        /// </summary>
        public override uint NormalDataRequest(int channelNumber)
        {
            return BLHToADC[CurrentBLHClick];
        }

        /// <summary>
        /// Used when called on the class type and returns two zero bytes each time. Calls through
        /// IFirmwareVersion2CommunicationInterface go to the explicit object-returning
        /// ReadBufferData below instead, because the return types differ.
        /// </summary>
        public byte[] ReadBufferData()
        {
            return new byte[2];
        }

        /// <summary>
        /// Returns a fresh 64-byte zero array whatever the offset. SetEEPROMAddress throws, so
        /// nothing written could be read back.
        /// </summary>
        public byte[] ReadEEPROMAddress(int offset, int v)
        {
            return new byte[64];
        }

        public bool TestSlaveActivityInquiry() => true;
        

        /// <summary>
        /// With willFail set, the value is dropped without an exception, so a read-back returns the
        /// previous rate.
        /// </summary>
        public override void SetProfileXSamplingRate(int profile, int value)
        {
            if (willFail == false)
            {
                this.activeCalibrationProfiles[profile].SamplingRate = value;
            }
        }

        public override void SetProfileXSensorSerialNumber(int profile, uint value)
        {
            this.activeCalibrationProfiles[profile].SensorSerialNumber = value.ToString();
        }

        /// <summary>
        /// Changes ProfileNumber on the profile under key v. This also changes what
        /// SetDeviceChannelSelectedProfile, GetProfileXNumberOfDirections and
        /// SetProfileXNumberOfDirections match against, since they all search by ProfileNumber.
        /// </summary>
        public void SetProfileXProfileNumber(int v, int value)
        {
            this.activeCalibrationProfiles[v].ProfileNumber = value;
        }

        public void SetInstrumentSerialNumber(uint value)
        {
            this.InstrumentSerialNumber = value;
        }

        /// <summary>
        /// direction arrives as object and is unboxed to int to index Offset.
        /// </summary>
        public void SetProfileXDirectionXOffset(int profile, object direction, uint value)
        {
            this.activeCalibrationProfiles[profile].Offset[(int)direction] = value;
        }

        public void SetSystemStreamState(int state)
        {
            this.SystemStreamState = state;
        }
        /// <summary>
        /// new int() is 0. The setter and getter take no channel, so every channel shares this one
        /// value.
        /// </summary>
        public int ShuntSwitch { get; set; } = new int();
        public void SetDeviceChannelShuntSwitch(int value)
        {
            this.ShuntSwitch = value;
        }

        public int GetDeviceChannelShuntSwitch()
        {
            return this.ShuntSwitch;
        }
        /// <summary>
        /// Starts at 0 (new uint()). The gain accessors below ignore profile and direction, so
        /// every profile and direction shares this one value.
        /// </summary>
        public uint Gain { get; set; } = new uint();


        public uint GetProfileXDirectionXGain(int profile, int direction)
        {
            return this.Gain;
        }

        public void SetProfileXDirectionXGain(int profile, int direction, uint value)
        {
            this.Gain = value;
        }

        /// <summary>
        /// Fills the whole current buffer with a sine of 60 cycles per 2500 samples, shifted up by
        /// the amplitude, so values run from 0 to 10000 around 5000. One period lasts 2500/60,
        /// about 41.7 samples. For n = 25 the phase is 2π·0.6, the sine is about -0.588, and the
        /// sample is about 5000 - 2939 = 2061. The length is whatever SetupADCCounter last left:
        /// 10001 by default, or 4.
        /// </summary>
        private void GenerateSineWave()
        {
            int SampleRate = 2500;
            uint Amplitude = 5000;
            int Frequency = 60;

            for (int n = 0; n <= SineWaveBuffer.Length - 1; n++)
            {
                // The math runs in double because 2 * Math.PI is evaluated first, so n * Frequency
                // / SampleRate is not cut down by integer division. Convert.ToUInt32 rounds to the
                // nearest integer, with ties going to even.
                SineWaveBuffer[n] = Convert.ToUInt32((Amplitude * Math.Sin(2 * Math.PI * n * Frequency / SampleRate)) + Amplitude);
            }
        }
        public int maxVoltage { get; set; }
        /// <summary>
        /// The int is stored as given, so any value, not only 0 or 1, reads back from
        /// GetDACMaxVoltageState.
        /// </summary>
        public void SetDACMaxVoltage(int doEnable)
        {
            this.maxVoltage = doEnable;
        }

        public int GetDACMaxVoltageState() => this.maxVoltage;

        public void SetProfileXOffsetOutputRange(int currentProfile, int value)
        {
            this.activeCalibrationProfiles[currentProfile].AnalogOffsetOutputRange = value;
        }

        public void SetProfileXSpanOutputRange(int currentProfile, int value)
        {
            this.activeCalibrationProfiles[currentProfile].AnalogSpanOutputRange = value;
        }

        public void SetProfileXDigitalToAnalogOffsetValue(int profile, int offset)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Searches by ChannelNumber rather than by key, so USB channel 1 resolves to the profile
        /// under key 2. With no match, FirstOrDefault yields a default pair whose Value is null,
        /// and reading ProfileNumber then throws NullReferenceException.
        /// </summary>
        internal override int GetDeviceChannelSelectedProfile(int channelNumber)
        {
            return this.activeCalibrationProfiles.FirstOrDefault(x => x.Value.ChannelNumber == channelNumber).Value.ProfileNumber;
        }

        public override List<int> GetAvailableBaudRates()
        {
            throw new NotImplementedException();
        }

        public override Device CreateDeviceType(string modelNumber, string serialNumber)
        {
            throw new NotImplementedException();
        }

        public int NumberOfDirections { get; set; }
        /// <summary>
        /// Looks up by ProfileNumber, not by dictionary key. First throws InvalidOperationException
        /// when no active profile has that number, and SetProfileXNumberOfDirections below uses the
        /// same search.
        /// </summary>
        public override int GetProfileXNumberOfDirections(int profileNumber)
        {
            return activeCalibrationProfiles.First(x => x.Value.ProfileNumber == profileNumber).Value.NumberOfDirections;
        }

        public void SetProfileXNumberOfDirections(int profile, int value)
        {
            activeCalibrationProfiles.First(x => x.Value.ProfileNumber == profile).Value.NumberOfDirections = value;
        }
        public int counter { get; set; }
        /// <summary>
        /// When counter is 0, concatenates the 5-byte initial block and the 16-byte tail into a new
        /// 21-byte array; otherwise returns the 16-byte tail alone. counter is reset by
        /// RunPreStreamingOperations and is not advanced here, so calls keep returning 21 bytes
        /// until a caller sets counter to a nonzero value.
        /// </summary>
        object IFirmwareVersion2CommunicationInterface.ReadBufferData()
        {
            if (counter == 0)
            {
                byte[] finalBufferData = new byte[initialBUfferData.Length + theRestOfBufferData.Length];
                initialBUfferData.CopyTo(finalBufferData, 0);
                theRestOfBufferData.CopyTo(finalBufferData, initialBUfferData.Length);

                return finalBufferData;
            }
            else
            {
                return theRestOfBufferData;
            }
        }

        /// <summary>
        /// Resets counter so that the next interface ReadBufferData includes the initial block.
        /// </summary>
        public void RunPreStreamingOperations()
        {
            counter = 0;
        }

        public object RunPostStreamingOperations()
        {
            return theRestOfBufferData;
        }

        /// <summary>
        /// DirectionType is indexed by the enum's int value, so each CalibrationDirections member
        /// addresses its own slot.
        /// </summary>
        public void SetProfileXDirectionXType(int profile, CalibrationDirections direction, int typeKey)
        {
            this.activeCalibrationProfiles[profile].DirectionType[(int)direction] = typeKey;
        }

        public int GetProfileXDirectionXType(int profile, CalibrationDirections direction)
        {
            return this.activeCalibrationProfiles[profile].DirectionType[(int)direction];
        }

        public int GetProfileXEncoderSamplingRate(int profile)
        {
            return this.EncoderSamplingRate;
        }

        /// <summary>
        /// Returns the same four bytes for every encoder, in a new array on each call.
        /// </summary>
        public byte[] GetChannelXEncoderReading(int encoder)
        {
            return new byte[] { 100, 100, 200, 200 };
        }

        public uint EncoderPPR { get; set; }

        public uint GetProfileXEncoderPPR(int profile)
        {
            return EncoderPPR;
        }

        public void SetProfileXEncoderSamplingRate(int profile, int value)
        {
            this.EncoderSamplingRate = value;
        }

        public int CalibrationTechnicianCode { get; set; }
        /// <summary>
        /// The calibration technician code is a single value shared by all profiles; both accessors
        /// ignore the profile argument.
        /// </summary>
        public int GetProfileXCalibrationTechnician(int profile)
        {
            return this.CalibrationTechnicianCode;
        }

        public void SetProfileXCalibrationTechnician(int profile, int calibrationTechnicianKey)
        {
            this.CalibrationTechnicianCode = calibrationTechnicianKey;
        }

        public void SetEEPROMAddress(int offset, byte value)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Returns 512 zero bytes for any address. SetTedsData throws, so this content cannot be
        /// changed.
        /// </summary>
        public byte[] GetTedsData(byte addressHigh, byte addressLow)
        {
            return new byte[512];
        }

        /// <summary>
        /// Backing flag for TedsIsConnected, false until set.
        /// </summary>
        public bool _TedsIsConnected { get; set; }
        public bool TedsIsConnected()
        {
            return _TedsIsConnected;
        }

        public void SetTedsData(byte addressHigh, byte addressLow, byte[] data)
        {
            throw new NotImplementedException();
        }

        public void SetAllTedsData()
        {
            throw new NotImplementedException();
        }

        public int GetAutoTeds()
        {
            throw new NotImplementedException();
        }

        public void SetAutoTeds(int isSet)
        {
            throw new NotImplementedException();
        }

        public int GetTedsTemplate()
        {
            return TEDSTempalteToUse;
        }

        public override string GetComPort()
        {
            throw new NotImplementedException();
        }

        public void SetSystemPowerSaveState(int state)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The result depends only on StartIndex, so parsing code receives fixed values whatever
        /// BitArray is passed in: 74 gives 5 and any other index gives 0.
        /// </summary>
        public int BitsToInteger(BitArray BitArrayName, int StartIndex, int Length)
        {
            if(StartIndex == 74)
            {
                return 5;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Answers from StartIndex alone: 112 gives 100, 178 gives 0.002, and 80, 146 and every
        /// other index give 0.
        /// </summary>
        public float BitsToSingle(BitArray BitArrayName, int StartIndex, int Length)
        {
            if(StartIndex == 80)
            {
                return 0;
            }
            if (StartIndex == 112)
            {
                return 100;
            }
            if (StartIndex == 146)
            {
                return 0;
            }
            if (StartIndex == 178)
            {
                return 0.002f;
            }
            return 0;
        }

        public uint BitsToUInteger(BitArray BitArrayName, int StartIndex, int Length)
        {
            return 0;
        }

        /// <summary>
        /// Every member from here to the end throws NotImplementedException, so any code path that
        /// calls one of them cannot run against this object.
        /// </summary>
        public int GetProfileXName(int profile)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXName(int profile, int name)
        {
            throw new NotImplementedException();
        }

        public DateTime GetProfileXCalibrationDateAndTime(int profile)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXCalibrationDateAndTime(int profile, DateTime dateTime)
        {
            throw new NotImplementedException();
        }

        public int GetProfileXNumber(int profile)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXNumber(int profile, int number)
        {
            throw new NotImplementedException();
        }

        public uint GetProfileXDirectionXGainRev0(int profile, int direction)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXDirectionXGainRev0(int profile, int direction, uint gain)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXCalibrationDate(int profile, DateTime date)
        {
            throw new NotImplementedException();
        }

        public string GetProfileXCalibrationDate(int profile)
        {
            throw new NotImplementedException();
        }

        public float GetProfileXDirectionXSensitivity(int profile, CalibrationDirections direction)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXDirectionXSensitivity(int profile, CalibrationDirections direction, float value)
        {
            throw new NotImplementedException();
        }

        public float GetProfileXExcitationVoltage(int profile)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXExcitationVoltage(int profile, float value)
        {
            throw new NotImplementedException();
        }

        public void SetSystemControlDevice(int key)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The linearization flag can still be switched through StartLinearization and
        /// StopLinearization.
        /// </summary>
        public void SetProfileXLinearizationState(int profile, int state)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceTareValue(int doTare)
        {
            throw new NotImplementedException();
        }

        public float GetDeviceTareValue()
        {
            throw new NotImplementedException();
        }

        public uint GetDeviceBatteryReading()
        {
            throw new NotImplementedException();
        }

        public void SetProfileXEncoderSynchronization(int profile, int mode)
        {
            throw new NotImplementedException();
        }

        public uint GetProfileXEncoderSynchronization(int profile)
        {
            throw new NotImplementedException();
        }

        public void ResetDevicePeakValue(float toValue)
        {
            throw new NotImplementedException();
        }

        public void ResetDeviceValleyValue(float toValue)
        {
            throw new NotImplementedException();
        }

        public float GetDevicePeakValue()
        {
            throw new NotImplementedException();
        }

        public float GetDeviceValleyValue()
        {
            throw new NotImplementedException();
        }

        public int GetProfileXSensorOutputType(int profile)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXSensorOutputType(int profile, int value)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Both the short and the ushort overloads throw. GetProfileXEncoderPPR reads the
        /// EncoderPPR property, which changes only through direct assignment.
        /// </summary>
        public void SetProfileXEncoderPPR(int profile, short value)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXEncoderPPR(int profile, ushort value)
        {
            throw new NotImplementedException();
        }

        public byte[] GetDataLoggingPreamble(int i, bool requireTimeout)
        {
            throw new NotImplementedException();
        }

        public byte[] GetDataLoggingPreambleSENSLOGPlus(int i, bool requireTimeout)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceTareValue(int channelNumber, uint tareValue)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceChannelEncoderState(int channelNumber, int state)
        {
            throw new NotImplementedException();
        }

        public int GetDeviceChannelEncoderState(int channelNumber)
        {
            throw new NotImplementedException();
        }

        public string GetDeviceLogNote(int i)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceLogNote(int logIndex, string message)
        {
            throw new NotImplementedException();
        }

        public byte[] GetDeviceLogData(int logIndex, uint length)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceLogNoteErase(int logIndex)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceLogWrite(int logIndex, int logWordSize, int dataRate, int source, int syncTag, int profile, int state)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceLogSetup(int logIndex, int logWordSize, int dataRate, int source, int syncTag, int profile)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceLogStartState(int logIndex, int state)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceChannelDegreeValue(int channelNumber, float degreeValue)
        {
            throw new NotImplementedException();
        }

        public void SetDeviceLogErase(int logIndex)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXOutputUnitType(int profile, int value)
        {
            throw new NotImplementedException();
        }

        public int GetProfileXOutputUnitType(int profile)
        {
            throw new NotImplementedException();
        }

        public UnitsOfMeasure GetProfileXConversionUnit(int profile)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXConversionUnit(int profile, UnitsOfMeasure value)
        {
            throw new NotImplementedException();
        }

        public int GetAutoTedsV1()
        {
            throw new NotImplementedException();
        }

        public void SetAutoTedsV1(int isSet)
        {
            throw new NotImplementedException();
        }

        public int SetDeviceChannelLoadTeds(int channelNumber)
        {
            throw new NotImplementedException();
        }

        public int GetProfileXDirectionXSign(int profile, int direction)
        {
            throw new NotImplementedException();
        }

        public void SetProfileXDirectionXSign(int profile, int direction, int value)
        {
            throw new NotImplementedException();
        }

        public void SetSystemDateSettings(IHH505WeekDayEnum weekDay, byte month, byte day, byte year)
        {
            throw new NotImplementedException();
        }

        public void SetSystemTimeSettings(bool isMilTime, bool isPM, byte hour, byte minute, byte second)
        {
            throw new NotImplementedException();
        }

        public int GetDeviceNumberOfDecimalPoints()
        {
            throw new NotImplementedException();
        }

        public void SetDeviceNumberOfDecimalPoints(int value)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Only the synchronous RunPreStreamingOperations resets counter; this async form throws.
        /// </summary>
        public Task RunPreStreamingOperationsAsync()
        {
            throw new NotImplementedException();
        }

        public int GetDeviceChannelDegreeValue(int channelNumber)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Of the reading calls, NormalDataRequest and GetChannelXEncoderReading return values,
        /// while this combined ADC and encoder reading throws.
        /// </summary>
        public Tuple<uint, byte[]> GetSensorADCAndEncoderReading(int channelNumber)
        {
            throw new NotImplementedException();
        }
    }
}
