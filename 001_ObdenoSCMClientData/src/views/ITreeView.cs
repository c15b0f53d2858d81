namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface for a tree view of folders
    /// </summary>
    public interface ITreeView
    {
    }
}
