namespace ALDEVIA.LookUpTables
{
    /// <summary>
    /// Register addresses that the Gen0 handheld interface reads through Read_Channel_Register.
    /// </summary>
    internal enum EEPromAddressLUT
    {
        /// <summary>
        /// The direction register of the Gen0 register map (0x6C; the map lists the USB board
        /// types, not the handheld types 5 and 10). A stored 1 means two directions.
        /// </summary>
        FullscaleBidirectional = 0x6C
    }
}
