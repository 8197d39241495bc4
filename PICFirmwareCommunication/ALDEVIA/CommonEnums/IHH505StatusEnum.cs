namespace ALDEVIA.CommonEnums {
    /// <summary>
    /// 0xFF is the unset value. Most codes run in sequence up to 0x23, but EMPTY, WRITE_IN_PROGRESS
    /// and USED sit apart at 0x3F, 0x3E and 0x3C. Never range-check status values against the
    /// sequential block alone.
    /// </summary>
    public enum IHH505StatusEnum {
        NULL = 0xFF, /*!< \brief Use to Initialize Structure. Invalid Status. */
        OK = 0x01,
        LENGTH_MAX_EXCEEDED = 0x02, /*!< \brief Set were the log is would exceed the storage available. */
        SECTOR_MAX_EXCEEDED = 0x03, /*!< \brief The number of times you tried to create a log exceed maximum number of logs available. */
        RAM_WROTE_MSB = 0x04, /*!< \brief Indicated what was transfered to RAM on request. */
        RAM_WROTE_LSB = 0x05, /*!< \brief Indicated what was transfered to RAM on request. */
        RAM_512B_LOGGED = 0x06, /*!< \brief Notification of logging successes via code 06 0 04 0a. */
        RAM_HALF_FULL = 0x07,
        RAM_FULL = 0x08,
        DOES_NOT_EXIST = 0x09, /*!< \brief The requested log does not exist. */
        REPEAT_SETUP_DETECTED = 0x0A,
        ADDR_EXCEEDED = 0x0B,
        LEN_EXCEEDED = 0x0C,
        ERASE_FAIL = 0x0D, /*!< \brief Unused. Erase complete. */
        LOCKED = 0x0E, /*!< \brief Unused */
        WRITE_DISABLED = 0x0F,
        WRITE_ENABLED = 0x10,
        FULL = 0x11, /*!< \brief Unused */
        TARGET_LEN_EXCEEDED = 0x12,
        FLASH_READ_REQ_FAILED = 0x13,
        FLASH_READ_REQ_SUCCESS = 0x14,
        FLASH_BUSY = 0x15,
        FLASH_ERASED = 0x16,
        FLASH_LOG_PRESENT = 0x17,
        FLASH_WAITING_INIT = 0x18,
        MEM_ALLOCATION_FAIL = 0x19,
        SERV_NOT_INIT = 0x1A,
        SERV_INIT_IN_PROGRESS = 0x1B,
        INIT_DONE = 0x1C,
        WORD_SIZE_ERROR = 0x1D,
        SOURCE_ERROR = 0x1E,
        RATE_ERROR = 0x1F,
        NULL_PTR_ERROR = 0x20,
        RTCC_NOT_READY = 0x21,
        PROF_DOES_NOT_EXIST = 0x22,
        ENC_RATE_DOES_NOT_EXIST = 0x23,
        EMPTY = 0x3F, /*!< \brief Unused to initialize structure. Used to erase a log.*/
        WRITE_IN_PROGRESS = 0x3E, /*!< \brief Unused to initialize structure. Used to initiate a log.*/
        USED = 0x3C,
    }
}
