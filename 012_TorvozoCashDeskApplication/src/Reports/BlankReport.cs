using CrystalDecisions.CrystalReports.Engine;

namespace Torvozo.CashDeskApplication.Reports
{
    /// <summary>The empty report the start-up runs once, so that the report engine is loaded.</summary>
    public class BlankReport : ReportDocument
    {
    }
}
