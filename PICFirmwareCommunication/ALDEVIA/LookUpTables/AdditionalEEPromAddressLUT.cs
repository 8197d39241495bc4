namespace ALDEVIA.LookUpTables
{
    /// <summary>
    /// Further registers that the Gen0 handheld interface reads.
    /// </summary>
    internal enum AdditionalEEPromAddressLUT
    {
        /// <summary>
        /// Channel register with the ADC gain (PGA) and sampling rate: 0x64 in the Gen0 register
        /// map (which lists the USB board types, not the handheld types 5 and 10).
        /// </summary>
        SampleRateGain = 0x64,

        /// <summary>
        /// Internal register with the decimal count in bits 16 and up and the unit code in bits 8
        /// to 15. The register map does not give its number; the handheld interface reads the
        /// decimal count from internal register 6 in the same way, so 6 is used.
        /// </summary>
        OutputFormatConfig = 6
    }
}
