using System.Text;

namespace ALDEVIA.CommonEnums {
    /// <summary>
    /// Encoder rates use their own code space, so code 2 here means 10 Hz while 2 in the strain
    /// gage rates means 10 SPS only by coincidence.
    /// </summary>
    public enum IHH505EncoderDataRates {
        LOG_RATE_NULL = 0xFF,
        LOG_RATE_1_SPS = 1,/*!< \brief Encoder only. 1 Hz. */
        LOG_RATE_10_SPS = 2,/*!< \brief Encoder only. 10 Hz. */
        LOG_RATE_100_SPS = 3,/*!< \brief Encoder only. 100 Hz. */
        LOG_RATE_1K_SPS = 4,/*!< \brief Encoder only. 1 KHz. */
    }
}
