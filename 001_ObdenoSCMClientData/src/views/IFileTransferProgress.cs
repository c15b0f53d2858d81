using System;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface specific for the file transfer progress implementation to implement
    /// </summary>
    public interface IFileTransferProgress
    {
        /// <summary>
        /// Event raised when the cancel button is clicked
        /// </summary>
        event EventHandler CancelTransfer;

        /// <summary>
        /// The text to set for the file transfer window title
        /// </summary>
        string WindowText { get; set; }

        /// <summary>
        /// The heading text for the file transfer window
        /// </summary>
        string Heading { get; set; }

        /// <summary>
        /// The file label for the individual file transfer
        /// </summary>
        string FileLabel { get; set; }

        /// <summary>
        /// The file progress label for the individual file transfer
        /// </summary>
        string FileProgressLabel { get; set; }

        /// <summary>
        /// The label for the overall file transfer progress
        /// </summary>
        string ProgressLabel { get; set; }

        /// <summary>
        /// The individual file transfer progress
        /// </summary>
        int FileProgress { get; set; }

        /// <summary>
        /// The overall transfer progress, this is for the total for all files being transferred
        /// </summary>
        int Progress { get; set; }
    }
}
