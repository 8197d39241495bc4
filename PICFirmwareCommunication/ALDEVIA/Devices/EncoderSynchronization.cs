/*
 * Encoder sync modes, not zero-based: Sync is 1, Async 2.
 */
namespace ALDEVIA.Devices {
    public enum EncoderSynchronization {
        Async = 2,
        Sync = 1
    }
}
