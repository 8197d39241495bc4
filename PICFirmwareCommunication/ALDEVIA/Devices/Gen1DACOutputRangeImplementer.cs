/*
 * Reads and writes the DAC output state and the per-profile DAC output range through the version 2
 * firmware interface. A CommonLookUpTable translates between the range strings that callers use
 * and the integer keys the device stores. Setting the state raises DACOutputStateChanged, and
 * setting a range by channel raises ChannelXDACOutputRangeChanged for that channel; setting a
 * range by profile raises no event. DCI must implement IFirmwareVersion2CommunicationInterface,
 * because each call casts it with 'as' and then uses the result directly.
 */
namespace ALDEVIA.Devices
{
   using Newtonsoft.Json.Linq;
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;
   using System;
   public class ChannelXDACOutputRangeChangedEventArgs : EventArgs
   {
      public int ChannelNumber { get; set; }
   }

   internal class Gen1DACOutputRangeImplementer : CharacteristicImplementer, ISupportDACOutputRangeCharacteristicImplementer
   {
      public event EventHandler DACOutputStateChanged;
      public event EventHandler<ChannelXDACOutputRangeChangedEventArgs> ChannelXDACOutputRangeChanged;

      internal Gen1DACOutputRangeImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels)
          : base(DCI, profileCalibrationModels)
      {
      }

      public bool DACOutputIsEnabled()
      {
         // Only a state of exactly 1 counts as enabled; 0 or any other value reads as disabled.
         return ((DCI as IFirmwareVersion2CommunicationInterface).GetDACOutputState() == 1);
      }

      public string GetChannelXDACOutputRange(int channel, CommonLookUpTable lut)
      {
         // The channel number is passed where the device expects a profile index, so channel N
         // reads profile N's range.
         return lut.DetermineValueFromKey((DCI as IFirmwareVersion2CommunicationInterface).GetProfileXDACOutputRange(channel));
      }

      public string GetProfileXDACOutputRange(int profile, CommonLookUpTable lut)
      {
         return lut.DetermineValueFromKey((DCI as IFirmwareVersion2CommunicationInterface).GetProfileXDACOutputRange(profile));
      }

      public void SetChannelXDACOutputRange(int channel, int profile, string outputRange, CommonLookUpTable lut)
      {
         // The table turns the range string back into its integer key. The profile argument, not
         // the channel, chooses which range is written, and the channel only labels the event.
         int DACOutputRange = lut.DetermineKeyFromValue(outputRange);
         (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXDACOutputRange(profile, DACOutputRange);
         this.ChannelXDACOutputRangeChanged?.Invoke(this, new ChannelXDACOutputRangeChangedEventArgs() { ChannelNumber = channel });
      }

      public void SetDACOutputState(int state)
      {
         (DCI as IFirmwareVersion2CommunicationInterface).SetDACOutputState(state);
         // The event is raised after the write with empty EventArgs, so subscribers must read the
         // new state back themselves.
         this.DACOutputStateChanged?.Invoke(this, new EventArgs());
      }

      public void SetProfileXDACOutputRange(int profile, string outputRange, CommonLookUpTable lut)
      {
         int DACOutputRange = lut.DetermineKeyFromValue(outputRange);
         (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXDACOutputRange(profile, DACOutputRange);
      }
   }
}
