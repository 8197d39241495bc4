/*
 * Log word widths of one to four bytes, with the NULL member set to 0xFF.
 */
namespace ALDEVIA.CommonEnums {
    public enum IHH505WordSize {
        LOG_WORD_BYTE_SIZE_NULL = 0xFF,
        LOG_WORD_BYTE_SIZE_1 = 0x01,
        LOG_WORD_BYTE_SIZE_2 = 0x02,
        LOG_WORD_BYTE_SIZE_3 = 0x03,
        LOG_WORD_BYTE_SIZE_4 = 0x04,
    }
}
