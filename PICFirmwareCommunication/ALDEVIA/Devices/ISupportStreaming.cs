/*
 * Streaming contract in three phases. It starts with pre-streaming work, sync or async, then
 * fetches data raw as an object or converted to StreamDataPoint[]. A post-streaming step follows,
 * one overload taking leftover bytes by ref, plus a factory for a raw-to-converted file converter.
 */
using System.Threading.Tasks;

namespace ALDEVIA.Devices
{
    public interface ISupportStreaming
    {
        void PreStreamingOperations(object[] args = null);
        Task PreStreamingOperationsAsync(object[] args = null);

        object GetStreamingData(object[] args = null);
        StreamDataPoint[] GetStreamingDataConverted(object[] args = null);

        void PostStreamingOperations(object[] arg = null);
        void PostStreamingOperations(ref byte[] remainingStreamData);

        StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataFilePath);
    }
}
