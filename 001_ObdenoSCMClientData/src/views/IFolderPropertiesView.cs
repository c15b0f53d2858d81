using System.Data;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface for the folder properties view
    /// </summary>
    public interface IFolderPropertiesView : ISCMDialogBase
    {
        /// <summary>
        /// The data source containing the secure user permission list for the selected folder
        /// </summary>
        DataTable FolderPermissionsDataSource { set; }
    }
}
