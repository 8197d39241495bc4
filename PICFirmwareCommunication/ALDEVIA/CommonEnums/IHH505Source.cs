using System.Text;

namespace ALDEVIA.CommonEnums {
    /// <summary>
    /// 0xFF marks no source, matching the unset value used by the data rate and word size enums.
    /// </summary>
    public enum IHH505Source {
        NONE = 0xFF,
        BRIDGE = 0x01,  /*!< \brief Strain Gage Bridge. */
        AMPV = 0x02,    /*!< \brief Voltage Amplifier. */
        AMPI = 0x03,    /*!< \brief Current Amplifier, */
        QEI = 0x04      /*!< \brief Encoder Input */
    }
}
