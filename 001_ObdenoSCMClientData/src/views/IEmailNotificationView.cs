using System;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface for the web space email notification settings
    /// </summary>
    public interface IEmailNotificationView
    {
        /// <summary>
        /// Event raised when any field has been edited
        /// </summary>
        event EventHandler EmailEdited;

        /// <summary>
        /// The email address for the 'from' notification address
        /// </summary>
        string EmailFromAddress { get; set; }

        /// <summary>
        /// The email notification subject
        /// </summary>
        string EmailSubject { get; set; }

        /// <summary>
        /// The email notification template
        /// </summary>
        string EmailTemplate { get; set; }

        /// <summary>
        /// Disable the send email notification check
        /// </summary>
        bool DisableSend { get; set; }
    }
}
