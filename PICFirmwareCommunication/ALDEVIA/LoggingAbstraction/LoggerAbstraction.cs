/*
 * Declares a static LogIt method whose body is empty, so calling it has no effect.
 */
namespace ALDEVIA.LoggingAbstraction
{
    internal static class LoggerAbstraction
    {
        public static void LogIt()
        {
        }
    }
}
