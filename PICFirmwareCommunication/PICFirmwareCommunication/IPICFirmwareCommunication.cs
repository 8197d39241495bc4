/*
 * Four small interfaces, each adding one settable addressing property. Channel is an int, while
 * Point, Profile and Direction are bytes.
 */
namespace PICFirmwareCommunication
{

    internal interface ISupportPoint
    {
        byte Point { get; set; }
    }
    internal interface ISupportProfile
    {
        byte Profile { get; set; }
    }
    internal interface ISupportChannel
    {
        int Channel { get; set; }      
    }
    internal interface ISupportDirection
    {
        byte Direction { get; set; }
    }
}
