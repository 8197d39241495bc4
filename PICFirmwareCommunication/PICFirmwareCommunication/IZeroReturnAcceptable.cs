namespace PICFirmwareCommunication
{
    /// <summary>
    /// Marks a command for which an empty reply is acceptable, so that it is not reported as an
    /// invalid command.
    /// </summary>
    internal interface IZeroReturnAcceptable
    {
    }
}
