namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface that any dashboard chart implementation should implement to expose its functionality to the presenter
    /// </summary>
    public interface IDashboardChart
    {
        /// <summary>
        /// Clear the chart data
        /// </summary>
        void ClearData();

        /// <summary>
        /// Add a data point to the chart
        /// </summary>
        /// <param name="name">The name or caption to use</param>
        /// <param name="value">The associated value for the caption name to display</param>
        void AddDataPoint(string name, double value);

        /// <summary>
        /// Display the warning on the dashboard chart
        /// </summary>
        /// <param name="warningMessage">The warning message details to display</param>
        void SetWarning(string warningMessage);
    }
}
