/*
 * Carries the state of a download to event handlers: byte counts with a percentage worked out from
 * them, a percentage with a text state, or a text state alone. Each constructor fills only its own
 * fields, so the others stay at 0 or null.
 */
using System;

namespace RTE.Converters.CodeLib
{
    /// <summary>
    /// Summary description for DownloadEventArgs.
    /// </summary>
    internal class DownloadEventArgs : EventArgs
    {
        private int percentDone;

        private string downloadState;

        private long totalFileSize;//文件大小

        private long currentFileSize;//当前下载文件大小

        public long TotalFileSize
        {
            get { return totalFileSize; }
            set { totalFileSize = value; }
        }

        public long CurrentFileSize
        {
            get { return currentFileSize; }
            set { currentFileSize = value; }
        }

        /// <param name="totalFileSize"></param>
        /// <param name="currentFileSize"></param>
        public DownloadEventArgs(long totalFileSize, long currentFileSize)
        {
            this.totalFileSize = totalFileSize;
            this.currentFileSize = currentFileSize;

            // Rounds toward zero, so 1023 of 1024 bytes gives 99.9, stored as 99, and 512 of 2048
            // gives 25.
            this.percentDone = (int)((double)currentFileSize / (double)totalFileSize * 100);
        }

        /// <param name="state"></param>
        public DownloadEventArgs(string state)
        {
            // Used for error reports, so PercentDone and both sizes stay 0.
            this.downloadState = state;
        }

        /// <param name="percentDone"></param>
        /// <param name="state"></param>
        public DownloadEventArgs(int percentDone, string state)
        {
            this.percentDone = percentDone;
            this.downloadState = state;
        }

        public int PercentDone
        {
            get { return this.percentDone; }
        }

        public string DownloadState
        {
            get { return this.downloadState; }
        }
    }

}
