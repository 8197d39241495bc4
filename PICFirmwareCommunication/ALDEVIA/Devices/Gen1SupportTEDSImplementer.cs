/*
 * Reads, caches and writes TEDS data for a version 2 firmware device. GenerateAllTEDSData reads
 * device pages into a 512-byte TEDSData buffer. It then unpacks that buffer into two 4096-bit
 * arrays: one holds every byte, and the other skips the first byte of each 32-byte block. The
 * engineering-unit, capacity and serial-number getters read fixed bit ranges from the second
 * array, so GenerateAllTEDSData must run before them. PreTEDSOperations and PostTEDSOperations
 * bracket a TEDS write: the first sets channel 0 to a given rate and remembers the old one, and
 * the second restores it.
 */
using System;
using System.Collections;
using System.Linq;
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
   internal class Gen1SupportTEDSImplementer : CharacteristicImplementer, ISupportTEDSCharacteristicImplementer
   {
      /// <summary>
      /// Filled by PreTEDSOperations and read by PostTEDSOperations; null or empty means there is
      /// nothing to restore.
      /// </summary>
      private string _cachedSamplingRateForTEDS;

      /// <summary>
      /// Once generated, it holds 512 bytes: offsets 0x000-0x0FF come from high address 0 and
      /// 0x100-0x1FF from high address 1.
      /// </summary>
      public byte[] TEDSData { get; set; }
      public BitArray TedsBitArray { get; set; }
      /// <summary>
      /// Because the first byte of each 32-byte block is left out, bit offsets in this array count
      /// only the other 31 bytes of every block.
      /// </summary>
      public BitArray TedsBitArrayNoChecksum { get; set; }


      internal Gen1SupportTEDSImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels)
          : base(DCI, profileCalibrationModels)
      {
      }

      public bool GetAutoTEDS()
      {
         return (DCI as IFirmwareVersion2CommunicationInterface).GetAutoTeds() == 1;
      }

      public byte[] GetTEDSData(byte highAddress, byte lowAddress)
      {
         /* 0x000 - 0x0FF is the xDCR TEDS  
             * 0x100 - 0x1FF is the ADC TEDS
             */
         if (TEDSData == null)
            return null;

         // The block is chosen from lowAddress alone. For example, lowAddress 3 starts at byte 96
         // and returns 32 bytes, and a block past the end returns fewer bytes or none.
         int byteOffset = lowAddress * 32;

         return TEDSData.Skip(byteOffset).Take(32).ToArray();
      }

      public uint GetTEDSEngineeringUnit()
      {
         uint value = 0;
         // Reads 6 bits starting at bit 74 of the checksum-free array. The value goes through its
         // text form, and a failed uint parse returns 0.
         uint.TryParse((DCI as IFirmwareVersion2CommunicationInterface).BitsToInteger(TedsBitArrayNoChecksum, 74, 6).ToString(), out value);
         return value;
      }

      public double GetTEDSMaxCapacity()
      {
         double value = 0;
         // Reads 32 bits starting at bit 112 as a single-precision value, then re-parses its text
         // as a double; a failed parse returns 0.
         double.TryParse((DCI as IFirmwareVersion2CommunicationInterface).BitsToSingle(TedsBitArrayNoChecksum, 112, 32).ToString(), out value);
         return value;
      }

      public string GetTEDSSerialNumber()
      {
         // The serial number is the 24-bit integer that starts at bit 40 of the checksum-free
         // array, returned as decimal text.
         return (DCI as IFirmwareVersion2CommunicationInterface).BitsToInteger(TedsBitArrayNoChecksum, 40, 24).ToString();
      }

      public int GetTEDSTemplate()
      {
         return (DCI as IFirmwareVersion2CommunicationInterface).GetTedsTemplate();
      }

      public void PostTEDSOperations(Action<int, string> SetChannelXSamplingRate)
      {
         //Restore the sampling rate if the user adjust it prior to the TEDS write
         if (_cachedSamplingRateForTEDS != null && _cachedSamplingRateForTEDS != string.Empty)
         {
            // The cached rate is always written back to channel 0.
            SetChannelXSamplingRate(0, _cachedSamplingRateForTEDS); // Yea more hardcoded stuff...
         }
      }

      public void PreTEDSOperations(Action<int, string> SetChannelXSamplingRate, string GetChannelXSamplingRate, string GetChannelXSamplingRatePossibleValues)
      {
         // Both string parameters are plain values. The first is cached for PostTEDSOperations,
         // and the second is applied to channel 0 immediately.
         _cachedSamplingRateForTEDS = GetChannelXSamplingRate;

         SetChannelXSamplingRate(0, GetChannelXSamplingRatePossibleValues);
      }

      public void ReloadTEDSData(string itemNumber, string proEliteItemNumber, IDigitalCharacteristicImplementer digitalAttributeBase, Action GenerateAllTEDSData, Action LoadTEDSConversionScaling)
      {
         // Nothing happens unless the item numbers match and a TEDS is connected. When they do,
         // the models are re-initialised before the TEDS data is regenerated and the scaling is
         // reloaded. The digital implementer must be a Gen1DigitalCharacteristicImplementer.
         if (itemNumber == proEliteItemNumber && TEDSIsConnected())
         {
            (digitalAttributeBase as Gen1DigitalCharacteristicImplementer).InitializeAllProfileCalibrationModels();
            GetTEDSLaser();
            GenerateAllTEDSData();
            LoadTEDSConversionScaling();
         }
      }

      public void SetAllTEDSData(IDigitalCharacteristicImplementer digitalAttributeBase, Action SetupTEDSIfAvailable)
      {
         (DCI as IFirmwareVersion2CommunicationInterface).SetAllTedsData();
         (digitalAttributeBase as Gen1DigitalCharacteristicImplementer).InitializeAllProfileCalibrationModels();
         // This runs after the device write and the model re-initialisation, so the setup sees the
         // new models.
         SetupTEDSIfAvailable();
      }

      public void SetAutoTEDS(bool isSet, Action SetupTEDSIfAvailable, IDigitalCharacteristicImplementer digitalAttributeBase)
      {
         (DCI as IFirmwareVersion2CommunicationInterface).SetAutoTeds(isSet ? 1 : 0);
      }

      public void SetTEDSData(byte pageNumber, byte blockNumber, byte[] data)
      {
         (DCI as IFirmwareVersion2CommunicationInterface).SetTedsData(pageNumber, blockNumber, data);
      }

      public bool TEDSIsConnected()
      {
         return (DCI as IFirmwareVersion2CommunicationInterface).TedsIsConnected();
      }

      public byte[] GetTEDSLaser()
      {
         // The null-conditional cast means that a DCI of another class, or a null result, yields
         // an empty array instead of throwing.
         return (DCI as FirmwareVersion2CommunicationInterface)?.GetTEDSLaser() ?? new byte[] { };
      }

      /// <summary>
      /// This reads USB200's TesData. And put it into the TedsData[] array
      /// </summary>
      public void GenerateAllTEDSData()
      {
         // A new buffer is created on each call, replacing earlier data. Each device page supplies
         // 32 bytes, split into two 16-byte ranges; for example, page 0x01 fills 0x20-0x3F.
         TEDSData = new byte[512];
         // Read TedsData from the device with 0x1000 in hex
         GetTEDSPageGen1(0x00, 0, 0x00, 0x0F);
         GetTEDSPageGen1(0x00, 0, 0x10, 0x1F);
         GetTEDSPageGen1(0x01, 0, 0x20, 0x2F);
         GetTEDSPageGen1(0x01, 0, 0x30, 0x3F);
         GetTEDSPageGen1(0x02, 0, 0x40, 0x4F);
         GetTEDSPageGen1(0x02, 0, 0x50, 0x5F);
         GetTEDSPageGen1(0x03, 0, 0x60, 0x6F);
         GetTEDSPageGen1(0x03, 0, 0x70, 0x7F);
         GetTEDSPageGen1(0x04, 0, 0x80, 0x8F);
         GetTEDSPageGen1(0x04, 0, 0x90, 0x9F);
         GetTEDSPageGen1(0x05, 0, 0xA0, 0xAF);
         GetTEDSPageGen1(0x05, 0, 0xB0, 0xBF);
         GetTEDSPageGen1(0x06, 0, 0xC0, 0xCF);
         GetTEDSPageGen1(0x06, 0, 0xD0, 0xDF);
         GetTEDSPageGen1(0x07, 0, 0xE0, 0xEF);
         GetTEDSPageGen1(0x07, 0, 0xF0, 0xFF);

         // Pages 0x08-0x0F fill high address 1. The low addresses restart at 0x00, so these bytes
         // land at offsets 0x100-0x1FF.
         GetTEDSPageGen1(0x08, 0x01, 0x00, 0x0F);
         GetTEDSPageGen1(0x08, 0x01, 0x10, 0x1F);
         GetTEDSPageGen1(0x09, 0x01, 0x20, 0x2F);
         GetTEDSPageGen1(0x09, 0x01, 0x30, 0x3F);
         GetTEDSPageGen1(0x0A, 0x01, 0x40, 0x4F);
         GetTEDSPageGen1(0x0A, 0x01, 0x50, 0x5F);
         GetTEDSPageGen1(0x0B, 0x01, 0x60, 0x6F);
         GetTEDSPageGen1(0x0B, 0x01, 0x70, 0x7F);
         GetTEDSPageGen1(0x0C, 0x01, 0x80, 0x8F);
         GetTEDSPageGen1(0x0C, 0x01, 0x90, 0x9F);
         GetTEDSPageGen1(0x0D, 0x01, 0xA0, 0xAF);
         GetTEDSPageGen1(0x0D, 0x01, 0xB0, 0xBF);
         GetTEDSPageGen1(0x0E, 0x01, 0xC0, 0xCF);
         GetTEDSPageGen1(0x0E, 0x01, 0xD0, 0xDF);
         GetTEDSPageGen1(0x0F, 0x01, 0xE0, 0xEF);
         GetTEDSPageGen1(0x0F, 0x01, 0xF0, 0xFF);

         // The bit arrays are rebuilt from the new buffer so they stay in step with TEDSData.
         LoadBitArrays();


      }

      private void LoadBitArrays()
      {
         // 4096 bits hold 512 bytes. The checksum-free array fills only its first 3968 bits (496
         // kept bytes) and leaves the rest false.
         TedsBitArray = new BitArray(4096);
         TedsBitArrayNoChecksum = new BitArray(4096);
         BytesToBits(TEDSData, TedsBitArray);
         BytesToBitsNoChecksum(TEDSData, TedsBitArrayNoChecksum);
      }

      private void GetTEDSPageGen1(byte pageNumber, int HighAddress, int LowAddressStart, int LowAddressEnd)
      {
         int i, arraycounter;
         // The whole page is read on each call, and the first argument is 0 in every call here.
         byte[] tedsData = (DCI as IFirmwareVersion2CommunicationInterface).GetTedsData(0, pageNumber);
         arraycounter = LowAddressStart;
         // Below 0x20 the low address is itself the offset into the page, so the two calls for
         // page 0 use 0 and 16. From 0x20 on, a start on a 32-byte boundary maps to offset 0 and
         // any other start to 16; for example, 0x50 % 0x20 = 0x10 gives 16.
         if (LowAddressStart >= 0x20)
         {
            arraycounter = LowAddressStart % 0x20 == 0 ? 0 : 16;
         }
         for (i = LowAddressStart; i <= LowAddressEnd; i++)
         {
            // Example: high address 1 with i = 0x25 writes TEDSData[256 + 37], which is index 293.
            TEDSData[HighAddress * 256 + i] = tedsData[arraycounter];
            arraycounter++;
         }
      }

      private void BytesToBitsNoChecksum(byte[] ByteArrayName, BitArray BitArrayName)
      {
         int j, k;
         j = 0;
         k = 0;
         //k is used as the checksum byte counter
         for (j = 0; j <= 511; j++)
         {
            // Bytes 0, 32, 64 and so on are skipped, and k counts only the kept bytes. Byte 33
            // therefore has k = 31 and fills bits 248-255.
            if (j % 32 != 0)
            {

               // Each bit is isolated by masking and dividing, and bit n of the byte goes to index
               // k*8+n, so the lowest bit gets the lowest index.
               int bit7 = (int)((ByteArrayName[j] & 128) / 128.0);
               int bit6 = (int)((ByteArrayName[j] & 64) / 64.0);
               int bit5 = (int)((ByteArrayName[j] & 32) / 32.0);
               int bit4 = (int)((ByteArrayName[j] & 16) / 16.0);
               int bit3 = (int)((ByteArrayName[j] & 8) / 8.0);
               int bit2 = (int)((ByteArrayName[j] & 4) / 4.0);
               int bit1 = (int)((ByteArrayName[j] & 2) / 2.0);
               int bit0 = (int)((ByteArrayName[j] & 1) / 1.0);

               BitArrayName[(k * 8) + 7] = (bit7 == 1);
               BitArrayName[(k * 8) + 6] = (bit6 == 1);
               BitArrayName[(k * 8) + 5] = (bit5 == 1);
               BitArrayName[(k * 8) + 4] = (bit4 == 1);
               BitArrayName[(k * 8) + 3] = (bit3 == 1);
               BitArrayName[(k * 8) + 2] = (bit2 == 1);
               BitArrayName[(k * 8) + 1] = (bit1 == 1);
               BitArrayName[(k * 8)] = (bit0 == 1);
               k++;
            }
         }
      }

      private void BytesToBits(byte[] ByteArrayName, BitArray BitArrayName)
      {

         // Uses the same lowest-bit-first order, with byte j filling bits j*8 to j*8+7 and no
         // bytes skipped. The source must hold at least 512 bytes.
         for (int j = 0; j <= 511; j++)
         {
            int bit7 = (int)((ByteArrayName[j] & 128) / 128.0);
            int bit6 = (int)((ByteArrayName[j] & 64) / 64.0);
            int bit5 = (int)((ByteArrayName[j] & 32) / 32.0);
            int bit4 = (int)((ByteArrayName[j] & 16) / 16.0);
            int bit3 = (int)((ByteArrayName[j] & 8) / 8.0);
            int bit2 = (int)((ByteArrayName[j] & 4) / 4.0);
            int bit1 = (int)((ByteArrayName[j] & 2) / 2.0);
            int bit0 = (int)((ByteArrayName[j] & 1) / 1.0);

            BitArrayName[(j * 8) + 7] = (bit7 == 1);
            BitArrayName[(j * 8) + 6] = (bit6 == 1);
            BitArrayName[(j * 8) + 5] = (bit5 == 1);
            BitArrayName[(j * 8) + 4] = (bit4 == 1);
            BitArrayName[(j * 8) + 3] = (bit3 == 1);
            BitArrayName[(j * 8) + 2] = (bit2 == 1);
            BitArrayName[(j * 8) + 1] = (bit1 == 1);
            BitArrayName[(j * 8)] = (bit0 == 1);
         }
      }

      public bool GetAutoTEDSV1()
      {
         // The V1 auto-TEDS query is separate from GetAutoTEDS, and only a value of 1 counts as
         // enabled.
         return (DCI as IFirmwareVersion2CommunicationInterface).GetAutoTedsV1() == 1;
      }

      public void SetAutoTEDSV1(bool isSet, Action setupTEDSIfAvailable, IDigitalCharacteristicImplementer digitalAttributeBase)
      {
         (DCI as IFirmwareVersion2CommunicationInterface).SetAutoTedsV1(isSet ? 1 : 0);
      }
   }
}
