namespace Obdeno.SCMClient.Data.entities
{
    /// <summary>
    /// The kind of target a dashboard link points to
    /// </summary>
    public enum DashboardLinkType
    {
        /// <summary>
        /// The only link target kind; its value is fixed at zero.
        /// </summary>
        SecureArea = 0,
    }
}
