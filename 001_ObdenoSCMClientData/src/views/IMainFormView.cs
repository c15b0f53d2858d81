using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using Obdeno.SCMClient.Data.entities;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface specific for the main form view implementation to implement
    /// </summary>
    public interface IMainFormView : ISynchronizeInvoke
    {
        /// <summary>
        /// Specifies whether it is possible for the MainForm to be visible when we receive focus
        /// </summary>
        bool AllowFocus { set; }

        /// <summary>
        /// Indicates whether the Secure Areas tab is active
        /// </summary>
        bool AreasTabActive { set; get; }

        /// <summary>
        /// Indicates wether the Queue Tab is Active
        /// </summary>
        bool QueuesTabActive { set; get; }

        /// <summary>
        /// Indicates wether the Content Tab is Active
        /// </summary>
        bool ContentTabActive { set; get; }

        /// <summary>
        /// Ask user to confirm operation being asked by system
        /// </summary>
        /// <param name="caption">The caption to display in the managed message box</param>
        /// <param name="message">The details of the message or question to ask the user</param>
        /// <returns>True if the user confirmed yes</returns>
        bool ConfirmAction(string caption, string message);

        /// <summary>
        /// Get destination folder where file will be saved
        /// </summary>
        /// <param name="fileName">File name for which the destination is selected</param>
        /// <param name="filter">The file filter to apply to the destination folder selection</param> 
        /// <returns>The selected destination folder</returns>
        string GetDestinationFolder(string fileName, string filter);

        /// <summary>
        /// Select a file(s) to upload to web space
        /// </summary>
        /// <returns>The selection list of files</returns>
        IList<string> SelectFiles();

        /// <summary>
        /// Show progress bar while executing long operation
        /// </summary>
        /// <param name="message">Message that will appear in the busy dialog</param>
        void ShowBusy(string message);

        /// <summary>
        /// Show progress bar while executing long operation
        /// </summary>
        /// <param name="message">Message that will appear in the busy dialog</param>
        /// <param name="current">Progress completed so far</param>
        /// <param name="total">Total progress</param>
        void ShowBusy(string message, int current, int total);

        /// <summary>
        /// hide progress bar
        /// </summary>
        void HideBusy();

        /// <summary>
        /// Shows a user message synchronously (i.e. pops up a message box).
        /// Should be called from the GUI thread only. If the call is made
        /// from the background polling thread it will block indefinitely.
        /// </summary>
        /// <param name="severity">The severity of the message</param>
        /// <param name="message">The message to be shown</param>
        void ShowUserMessage(TraceLevel severity, string message);

        /// <summary>
        /// Shows a user message asynchronously.
        /// Suitable for calling from the background polling thread.
        /// </summary>
        /// <param name="severity">The severity of the message</param>
        /// <param name="message">The message to be shown</param>
        void ShowUserMessageAsync(TraceLevel severity, string message);

        /// <summary>
        /// Shows a tray tip
        /// </summary>
        void ShowBalloonTip(string caption, string message);

        /// <summary>
        /// Hides the tray tip
        /// </summary>
        void HideBalloonTip();

        /// <summary>
        /// Sets the selected tab
        /// </summary>
        /// <param name="tab">The main page tab</param>
        void SetMainTab(MainPageTabs tab);
    }
}
