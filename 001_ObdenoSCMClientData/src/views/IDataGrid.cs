using System;
using System.Collections.Generic;
using Obdeno.SCMClient.Data.entities;

namespace Obdeno.SCMClient.Data.views
{
    /// <summary>
    /// The interface specific data grid view needs to implement
    /// </summary>
    public interface IDataGrid
    {
        /// <summary>
        /// Event raised when the grid selected rows have changed
        /// </summary>
        event EventHandler<GridSelectionData> SelectionChanged;

        /// <summary>
        /// The grids data table
        /// </summary>
        object GridDataSource { get; set; }

        /// <summary>
        /// The current grid selection
        /// </summary>
        GridSelectionData SelectedRowData { get; }

        /// <summary>
        /// The number of rows in the grid
        /// </summary>
        int RowCount { get; }

        /// <summary>
        /// These <see cref="EventArgs"/> row double clicked has occurred
        /// </summary>
        event EventHandler RowDoubleClicked;

        /// <summary>
        /// Select all rows in the grid
        /// </summary>
        void SelectAll();

        /// <summary>
        /// Select no rows in the grid
        /// </summary>
        void SelectNone();

        /// <summary>
        /// Builds the grid columns to display, this could be a <see cref="SCMLabelGridColumn"/> or a <see cref="SCMHyperLinkGridColumn"/> type column
        /// </summary>
        /// <param name="columns">The columns to build</param>
        void InitialiseColumns(List<SCMGridColumn> columns);
    }
}
