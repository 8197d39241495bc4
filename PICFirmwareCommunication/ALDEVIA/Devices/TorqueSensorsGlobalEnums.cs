/*
 * Two direction enums: load (Tension, Compression) and rotation (CW, CCW).
 */
namespace ALDEVIA.Devices
{
    public enum LoadDirection
    {
        Tension,
        Compression
    }

    public enum ToruqeDirections
    {
        CW,
        CCW
    }
}
