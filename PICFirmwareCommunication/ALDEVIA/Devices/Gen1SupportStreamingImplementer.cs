/*
 * Drives data streaming on a version 2 firmware device. Callers first pass in the profile model
 * and a sampling rate with GetPreStreamingVariables. Then PreStreamingOperations, or its async
 * form, starts the device's pre-streaming step and chooses a converter. GetStreamingDataConverted
 * reads one buffer and parses it with that converter, and PostStreamingOperations runs the
 * device's post-streaming step and discards the converter. The converter choice depends on whether
 * the profile's current sampling rate equals the remembered one: a match picks
 * USB225MaxSPSStreamDataConverter with 3, anything else picks SingleADCStreamDataConverter with 4.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace ALDEVIA.Devices
{
   internal class Gen1SupportStreamingImplementer : CharacteristicImplementer, ISupportStreamingCharacteristicImplementor
   {
      /// <summary>
      /// Built by the pre-streaming step and set to null afterwards, so GetStreamingDataConverted
      /// works only between those two steps.
      /// </summary>
      private Gen1BaseStreamDataConverter streamDataConverter;
      /// <summary>
      /// Set only by GetPreStreamingVariables, and both pre-streaming methods dereference it, so
      /// that method must run first.
      /// </summary>
      private ISupportDigitalProfileCalibrationModel pm;
      private string lastSamplingRate;

      internal Gen1SupportStreamingImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels)
          : base(DCI, profileCalibrationModels)
      {
      }
      public StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataFilePath, ISupportDigitalProfileCalibrationModel pm, CommonLookUpTable proLUT)
      {
         // The last table entry is taken as the maximum rate, so the table must list rates with
         // the highest last. An empty list makes Last throw.
         string maxSampRate = proLUT.GetEntryValues().Last();
         if (pm.SamplingRate == maxSampRate)
         {
            return new USB225MaxSPSStreamDataConverter(rawDataFilePath, convertedDataFilePath, pm.ADCConversionService, 3);
         }
         return new SingleADCStreamDataConverter(rawDataFilePath, convertedDataFilePath, pm.ADCConversionService, 4, true);
      }

      public object GetStreamingData(object[] args = null)
      {
         return (DCI as IFirmwareVersion2CommunicationInterface).ReadBufferData();
      }

      public StreamDataPoint[] GetStreamingDataConverted(object[] args = null)
      {
         // Each call reads one buffer and stamps it with the current local time as a string before
         // parsing.
         Tuple<string, byte[]> inputItem = new Tuple<string, byte[]>(DateTime.Now.ToString(), (byte[])(DCI as IFirmwareVersion2CommunicationInterface).ReadBufferData());

         // The single buffer is wrapped in a one-item list and parsed with the converter's own
         // packet size.
         return streamDataConverter.RunDataCollectionParsingLogic(new List<Tuple<string, byte[]>>() { inputItem }, streamDataConverter.PacketSize, false).ToArray();
      }

      public void PostStreamingOperations(object[] arg = null)
      {
         (DCI as IFirmwareVersion2CommunicationInterface).RunPostStreamingOperations();
         streamDataConverter = null;
      }

      public void PostStreamingOperations(ref byte[] remainingStreamData)
      {
         // Whatever the device returns after streaming is handed back as leftover data. A null
         // result becomes an empty array, so the caller's reference is never set to null.
         byte[] processedData = (byte[])(DCI as IFirmwareVersion2CommunicationInterface).RunPostStreamingOperations();
         if (processedData == null)
         {
            processedData = new byte[0];
         }
         remainingStreamData = processedData;
         streamDataConverter = null;
      }

      public void PreStreamingOperations(object[] args = null)
      {
         (DCI as IFirmwareVersion2CommunicationInterface).RunPreStreamingOperations();
         // Strings are compared exactly, so the max-rate converter is chosen only when the model's
         // rate is the same text that was passed to GetPreStreamingVariables.
         if (pm.SamplingRate == lastSamplingRate)
         {
            streamDataConverter = new USB225MaxSPSStreamDataConverter(pm.ADCConversionService, 3, true);
         }
         else
         {
            streamDataConverter = new SingleADCStreamDataConverter(pm.ADCConversionService, 4, true);
         }
      }

      public void GetPreStreamingVariables(ISupportDigitalProfileCalibrationModel profileCalibrationModel, string samplingRate)
      {
         pm = profileCalibrationModel;
         lastSamplingRate = samplingRate;
      }

      public async Task PreStreamingOperationsAsync(object[] args = null)
      {
         // The device finishes its pre-streaming step before the converter is chosen, in the same
         // order as the synchronous version.
         await (DCI as IFirmwareVersion2CommunicationInterface).RunPreStreamingOperationsAsync();

         if (pm.SamplingRate == lastSamplingRate)
         {
            streamDataConverter = new USB225MaxSPSStreamDataConverter(pm.ADCConversionService, 3, true);
         }
         else
         {
            streamDataConverter = new SingleADCStreamDataConverter(pm.ADCConversionService, 4, true);
         }
      }
   }
}
