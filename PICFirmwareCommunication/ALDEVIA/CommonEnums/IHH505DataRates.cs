namespace ALDEVIA.CommonEnums {
    /// <summary>
    /// Codes do not follow the rate order. 1 SPS is 0x10 and 1 kSPS is 0x11, placed after 0x0F.
    /// Convert these by name or value, never by ordinal position. 0xFF marks an unset rate.
    /// </summary>
    public enum IHH505DataRates {
        LOG_RATE_NULL = 0xFF,
        LOG_RATE_1_SPS = 0x10, /*!< \brief Strain Gage only. Will store 1 sample of PEAK value. */
        LOG_RATE_2P5_SPS = 0x00, /*!< \brief Strain Gage only. 2.5 Hz. */
        LOG_RATE_5_SPS = 0x01, /*!< \brief Strain gage only. 5 Hz. */
        LOG_RATE_10_SPS = 0x02, /*!< \brief Strain Gage only. 10 Hz. */
        LOG_RATE_16P6_SPS = 0x03, /*!< \brief Strain gage only. 16.6 Hz. */
        LOG_RATE_20_SPS = 0x04, /*!< \brief Strain gage only. 20 Hz. */
        LOG_RATE_50_SPS = 0x05, /*!< \brief Strain Gage only. 50 Hz. */
        LOG_RATE_60_SPS = 0x06, /*!< \brief Strain gage only. 60 Hz. */
        LOG_RATE_100_SPS = 0x07, /*!< \brief Strain Gage only. 100 Hz. */
        LOG_RATE_400_SPS = 0x08, /*!< \brief Strain Gage only. 400 Hz. */
        LOG_RATE_1K_SPS = 0x11, /*!< \brief Strain gage only. 1000 Hz. */
        LOG_RATE_1K2_SPS = 0x09, /*!< \brief Strain gage only. 1200 Hz. */
        LOG_RATE_2K4_SPS = 0x0A, /*!< \brief Strain gage only. 2400 Hz */
        LOG_RATE_4K8_SPS = 0x0B, /*!< \brief Strain gage only. 4800 Hz. */
        LOG_RATE_7K2_SPS = 0x0C, /*!< \brief Strain gage only. 7200 Hz. */
        LOG_RATE_14K4_SPS = 0x0D, /*!< \brief Strain gage only. 14400 Hz. */
        LOG_RATE_19K2_SPS = 0x0E, /*!< \brief Strain Gage only. 19200 Hz. */
        LOG_RATE_38K4_SPS = 0x0F, /*!< \brief Strain gage only. 38400 Hz. */
    }
}
