namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface every dialog view builds on
    /// </summary>
    public interface ISCMDialogBase
    {
    }
}
