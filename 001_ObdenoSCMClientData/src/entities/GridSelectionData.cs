using System;

namespace Obdeno.SCMClient.Data.entities
{
    /// <summary>
    /// The current selection of a data grid
    /// </summary>
    public class GridSelectionData : EventArgs
    {
    }
}
