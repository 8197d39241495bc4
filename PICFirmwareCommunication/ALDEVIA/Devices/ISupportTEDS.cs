/*
 * Public TEDS contract. Raw data is read by high and low address bytes and written by page and
 * block, alongside connection and auto-TEDS state and single fields (serial number, engineering
 * unit, max capacity). Pre and post hooks surround TEDS work.
 */
namespace ALDEVIA.Devices
{
    public interface ISupportTEDS
    {
        byte[] GetTEDSData(byte highAddress, byte lowAddress);
        void SetTEDSData(byte pageNumber, byte blockNumber, byte[] data);

        int GetTEDSTemplate();
        bool TEDSIsConnected();
        bool GetAutoTEDS();
        void SetAutoTEDS(bool isSet);
        void SetAllTEDSData();
        string GetTEDSSerialNumber();
        uint GetTEDSEngineeringUnit();
        double GetTEDSMaxCapacity();
        void PreTEDSOperations();
        void ReloadTEDSData();
        void PostTEDSOperations();
        int SetDeviceChannelLoadTeds(int channelNumber);
    }
}
