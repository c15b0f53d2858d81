using System;
using Obdeno.SCMClient.Data.entities;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface that any dashboard table implementation should implement to expose its functionality to the presenter
    /// </summary>
    public interface IDashboardTable
    {
        /// <summary>
        /// Event raised when a link is clicked on the dashboard table
        /// </summary>
        event EventHandler<DashboardLinkData> LinkClicked;

        /// <summary>
        /// Event raised when the dashboard table row count has changed
        /// </summary>
        event EventHandler<DashboardTableRowCountData> RowCountChanged;

        /// <summary>
        /// The tables heading
        /// </summary>
        string Heading { get; set; }

        /// <summary>
        /// The number of rows to distplay
        /// </summary>
        int RowsToDisplay { get; set; }

        /// <summary>
        /// Clear the chart data
        /// </summary>
        void ClearData();

        /// <summary>
        /// Set a label with the given text in the chart
        /// </summary>
        /// <param name="row">The row indexto set the data</param>
        /// <param name="column">The column index to set the data</param>
        /// <param name="text">The text to set the data to</param>
        void SetLabel(int row, int column, string text);

        /// <summary>
        /// Set a label with the given text in the chart
        /// </summary>
        /// <param name="row">The row indexto set the data</param>
        /// <param name="column">The column index to set the data</param>
        /// <param name="text">The text to set the data to</param>
        /// <param name="fontBold">Displays the text in a bold font if true</param>
        void SetLabel(int row, int column, string text, bool fontBold);

        /// <summary>
        /// Sets the cell at the given row and column index to clickable text. The linkData object
        /// is the value the table passes back through LinkClicked when this cell is clicked, so the
        /// presenter can tell which target was chosen. Unlike SetLabel, this overload takes no bold
        /// option. Cells use the same row and column indexing as SetLabel, and ClearData removes
        /// them along with the other table data.
        /// </summary>
        void SetLinkLabel(int row, int column, string text, DashboardLinkData linkData);

        /// <summary>
        /// Triggers the table to display the busy mouse indicator
        /// </summary>
        void ShowBusy();

        /// <summary>
        /// Triggers the table hide the busy mouse indicator
        /// </summary>
        void HideBusy();
    }
}
