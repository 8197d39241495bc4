/*
 * Event data reporting log download progress as a count of items downloaded against a total.
 */
using System;

namespace ALDEVIA.EventArgExtensions
{
    public class LogDownloadUpdateEventArgs : EventArgs
    {
        public LogDownloadUpdateEventArgs(int downloaded, int total)
        {
            Downloaded = downloaded;
            Total = total;
        }

        public int Downloaded { get; set; }

        public int Total { get; set; }

        /// <summary>
        /// Recomputed on each read: Total 100 and Downloaded 40 give 60.
        /// </summary>
        public int Remaining { get { return Total - Downloaded; } }
    }
}
