using Obdeno.SCMClient.Data.SCMService;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface specific for a new area dialog view implementation
    /// </summary>
    public interface INewAreaDialog : ISCMDialogBase
    {
        /// <summary>
        /// The new area name
        /// </summary>
        string AreaName { get; set; }

        /// <summary>
        /// The new area Id
        /// </summary>
        int NewAreaId { get; set; }
    }
}
