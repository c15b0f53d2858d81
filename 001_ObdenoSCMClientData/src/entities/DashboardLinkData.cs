using System;

namespace Obdeno.SCMClient.Data.entities
{
    /// <summary>
    /// The data a dashboard table link carries, passed back through LinkClicked to tell which target was chosen
    /// </summary>
    public class DashboardLinkData : EventArgs
    {
        /// <summary>
        /// The kind of target the link points to
        /// </summary>
        public DashboardLinkType LinkType { get; set; }

        /// <summary>
        /// The id of the target the link points to
        /// </summary>
        public int Id { get; set; }
    }
}
