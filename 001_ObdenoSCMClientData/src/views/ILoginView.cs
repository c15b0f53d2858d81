using System.Diagnostics;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface specific to the login view implementation to implement
    /// </summary>
    public interface ILoginView
    {
        /// <summary>
        /// The web URL to log on to
        /// </summary>
        string Url { get; set; }

        /// <summary>
        /// The webspace user name to log on using
        /// </summary>
        string Username { get; set; }

        /// <summary>
        /// The password for the user
        /// </summary>
        string Password { get; set; }

        /// <summary>
        /// Set the text value to indiciate whether the user wishes to save the password or not
        /// </summary>
        bool SavePassword { get; set; }

        /// <summary>
        /// Enables the login and cancel buttons so that the user may attempt to login or cancel this dialog.
        /// Disabling the buttons means that the user cannot interact whilst trying to login
        /// </summary>
        bool ButtonsVisible { get; set; }

        /// <summary>
        /// Enables/disables a mechanism to show to the user that something happening that cannot be interupted
        /// </summary>
        bool ShowBusy { get; set; }

        /// <summary>
        /// The text value containing the text indicating the progress of the current action that the user has no control over until compeletion
        /// </summary>
        string ProgressText { get; set; }

        /// <summary>
        /// The test value containing the text indicating the status of the current action
        /// </summary>
        string StatusText { get; set; }

        /// <summary>
        /// The text value containing the text to advise the user on the copyright
        /// </summary>
        string CopyrightNotice { set; }

        /// <summary>
        /// Enables/disables the login form for user interaction
        /// </summary>
        bool FormEnabled { get; set; }

        /// <summary>
        /// Shows a message to the user
        /// </summary>
        /// <param name="severity">The severity of the message advice to the user i.e.Error,Warning, Informational</param>
        /// <param name="message">The message to display to the user</param>
        void ShowUserMessage(TraceLevel severity, string message);
    }
}
