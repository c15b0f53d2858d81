namespace Obdeno.SCMClient.Data.entities
{
    /// <summary>
    /// A column a data grid displays
    /// </summary>
    public class SCMGridColumn
    {
    }
}
