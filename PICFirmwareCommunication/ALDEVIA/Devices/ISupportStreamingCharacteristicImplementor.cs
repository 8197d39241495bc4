/*
 * Worker counterpart of ISupportStreaming with the same phase methods. The converter factory also
 * takes the profile calibration model and a lookup table, and GetPreStreamingVariables takes that
 * model and a sampling-rate string.
 */
using ALDEVIA.LookUpTables;
using System.Threading.Tasks;

namespace ALDEVIA.Devices
{
    internal interface ISupportStreamingCharacteristicImplementor
    {
        void PreStreamingOperations(object[] args = null);
        Task PreStreamingOperationsAsync(object[] args = null);
        object GetStreamingData(object[] args = null);
        StreamDataPoint[] GetStreamingDataConverted(object[] args = null);
        void PostStreamingOperations(object[] arg = null);
        void PostStreamingOperations(ref byte[] remainingStreamData);

        StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataFilePath,
            ISupportDigitalProfileCalibrationModel pm, CommonLookUpTable proLUT);

        void GetPreStreamingVariables(ISupportDigitalProfileCalibrationModel pm, string samplingRate); 
    }
}
