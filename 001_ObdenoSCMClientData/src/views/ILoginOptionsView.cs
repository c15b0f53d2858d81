using System;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface for a view to specific login options view implementation to implement
    /// </summary>
    public interface ILoginOptionsView : ISCMDialogBase
    {
        /// <summary>
        /// Event raised when the use proxy checkbox state changes 
        /// </summary>
        event EventHandler UseProxyCheckChanged;

        /// <summary>
        /// Event raised when the save option button is clicked
        /// </summary>
        event EventHandler SaveClicked;

        /// <summary>
        /// The location to save the file queue
        /// </summary>
        string QueueLocation { get; set; }

        /// <summary>
        /// Set to true if the proxy settings are to be used
        /// </summary>
        bool UseProxy { get; set; }

        /// <summary>
        /// Set to true if the proxy settings should be enabled for use
        /// </summary>
        bool ProxySettingsEnabled { set; }

        /// <summary>
        /// The proxy host to use
        /// </summary>
        string ProxyHost { get; set; }

        /// <summary>
        /// The proxy port to use
        /// </summary>
        int ProxyPort { get; set; }

        /// <summary>
        /// The proxy username to use
        /// </summary>
        string ProxyUsername { get; set; }

        /// <summary>
        /// The proxy password to use
        /// </summary>
        string ProxyPassword { get; set; }

        /// <summary>
        /// Set to true if the http keep alive setting should be disabled
        /// </summary>
        bool DisableHttpKeepalives { get; set; }
    }
}
