using System;
using System.Data;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface for the create users view
    /// </summary>
    public interface IEditUserView : ISCMDialogBase
    {
        /// <summary>
        /// Event raised when the use email for username checkbox state changes
        /// </summary>
        event EventHandler UseEmailForUsernameCheckChanged;

        /// <summary>
        /// The user first name
        /// </summary>
        string UserFirstName { get; set; }

        /// <summary>
        /// The user last name
        /// </summary>
        string UserLastName { get; set; }

        /// <summary>
        /// The user email
        /// </summary>
        string UserEmail { get; set; }

        /// <summary>
        /// The user name to to use for login
        /// </summary>
        string UserName { get; set; }

        /// <summary>
        /// Set to true to enable the username field
        /// </summary>
        bool UserNameEnabled { set; }

        /// <summary>
        /// Set to true if the username is to use the email address only
        /// </summary>
        bool UseEmailForUsername { get; set; }

        /// <summary>
        /// The data source containing the secure user permission list
        /// </summary>
        DataTable UserApplicationsDataSource { set; }

        /// <summary>
        /// presenter requests result of prompt
        /// </summary>
        /// <param name="caption">The caption to display in the windows message box</param>
        /// <param name="message">The message to display in the windows message box</param>
        /// <returns>True if the user wants messages about action confirmed again</returns>
        bool ConfirmAction(string caption, string message);

        /// <summary>
        /// The tree view containing the list of folders, this is used to apply permissions for each folder in the secure area
        /// </summary>
        ITreeView FoldersPermissionsTree { get; }
    }
}
