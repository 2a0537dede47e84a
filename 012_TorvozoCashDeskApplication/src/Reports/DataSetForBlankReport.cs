/*
 * Data set of the blank report: a single table named BlankTable with the text columns Id and
 * StringRepresentation, created and added in the constructor. AddBlankTableRow appends one row,
 * with its values in that column order.
 */
using System.Data;

namespace Torvozo.CashDeskApplication.Reports
{
    /// <summary>The data of the blank report: one table of (Id, StringRepresentation) rows.</summary>
    public class DataSetForBlankReport : DataSet
    {
        public DataSetForBlankReport()
        {
            BlankTable = new BlankTableDataTable();
            Tables.Add(BlankTable);
        }

        public BlankTableDataTable BlankTable { get; private set; }

        public class BlankTableDataTable : DataTable
        {
            public BlankTableDataTable() : base("BlankTable")
            {
                Columns.Add("Id");
                Columns.Add("StringRepresentation");
            }

            public void AddBlankTableRow(string id, string stringRepresentation)
            {
                // The values are matched to the columns by position: id goes to Id and
                // stringRepresentation to StringRepresentation.
                Rows.Add(id, stringRepresentation);
            }
        }
    }
}
