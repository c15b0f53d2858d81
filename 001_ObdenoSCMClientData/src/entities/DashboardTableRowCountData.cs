using System;

namespace Obdeno.SCMClient.Data.entities
{
    /// <summary>
    /// The data raised when the dashboard table row count has changed
    /// </summary>
    public class DashboardTableRowCountData : EventArgs
    {
    }
}
