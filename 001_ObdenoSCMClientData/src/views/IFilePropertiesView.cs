using System;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface for the file properties dialog, this is used for user to view and edit a file details
    /// </summary>
    public interface IFilePropertiesView : ISCMDialogBase
    {
        /// <summary>
        /// True if the data on the dialog has changed and would need to be saved
        /// </summary>
        bool DataChanged { get;  }

        /// <summary>
        /// The name of the parent folder containing the file
        /// </summary>
        string ParentFolderName { set; }

        /// <summary>
        /// The file label to display to indicate what file the user is viewing
        /// </summary>
        string FileLabel { set; }

        /// <summary>
        /// The size of the file in bytes
        /// </summary>
        int FileSize { set; }

        /// <summary>
        /// The title of the file
        /// </summary>
        string FileTitle { get; set; }

        /// <summary>
        /// The description of the file
        /// </summary>
        string FileDescription { get; set; }

        /// <summary>
        /// The date the file is visible from
        /// </summary>
        DateTime EnableFrom { get; set; }

        /// <summary>
        /// The date the file is visible until
        /// </summary>
        DateTime EnableTo { get; set; }
    }
}
