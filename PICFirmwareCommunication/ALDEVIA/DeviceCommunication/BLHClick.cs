namespace ALDEVIA.DeviceCommunication
{
    // These are values that are invariant for device BLH Click
    internal enum BLHClick
    {
        /// <summary>
        /// Values are consecutive indexes 0 to 4 that stand for half steps, so index times 0.5
        /// gives the named amount.
        /// </summary>
        Zero = 0,
        Zero_p_5 = 1,
        One = 2,
        One_p_5 = 3,
        Two = 4
    }
}
