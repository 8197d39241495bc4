/*
 * Maps each digital I/O number to a named function. Reading fetches the device's integer code for
 * that I/O and turns it into a name through a CommonLookUpTable. Writing turns a name into its
 * code and sends it, then raises IOFunctionMappingChanged with the I/O number; FunctionName in the
 * event args keeps its default of 0.
 */
using System;
using ALDEVIA.LookUpTables;
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
   public class IOFunctionMappingChangedEventArgs : EventArgs
   {
      public int IONumber { get; set; }
      public int FunctionName { get; set; }
   }

   internal class Gen1IOFunctionMappingImplementer : CharacteristicImplementer, ISupportIOFunctionMappingCharacteristicImplementer
   {
      public event EventHandler<IOFunctionMappingChangedEventArgs> IOFunctionMappingChanged;

      internal Gen1IOFunctionMappingImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels)
          : base(DCI, profileCalibrationModels)
      {
      }

      public string GetIOFunctionForIONumber(int ioNumber, CommonLookUpTable lut)
      {
         int result = (DCI as IFirmwareVersion2CommunicationInterface).GDDIF(ioNumber);
         // The lookup table decides the returned name, so a code with no entry depends on how
         // DetermineValueFromKey handles it.
         return lut.DetermineValueFromKey(result);
      }

      public void SetIOFunction(int ioNumber, string functionName, CommonLookUpTable lut)
      {
         (DCI as IFirmwareVersion2CommunicationInterface).SDDIF(ioNumber, lut.DetermineKeyFromValue(functionName));
         IOFunctionMappingChanged?.Invoke(this, new IOFunctionMappingChangedEventArgs() { IONumber = ioNumber });
      }
   }
}
