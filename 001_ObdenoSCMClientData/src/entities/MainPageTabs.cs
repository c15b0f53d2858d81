namespace Obdeno.SCMClient.Data.entities
{
    /// <summary>
    /// The tabs of the main page
    /// </summary>
    public enum MainPageTabs
    {
        /// <summary>
        /// The Secure Areas tab
        /// </summary>
        Areas,

        /// <summary>
        /// The Queue tab
        /// </summary>
        Queues,

        /// <summary>
        /// The Content tab
        /// </summary>
        Content,
    }
}
