namespace Torvozo.CashDeskApplication
{
    /// <summary>The message store of the cash desk program (G7/Message).</summary>
    internal static class MyLocalization
    {
        internal static string MdbFileName
        {
            get { return "TorvozoCashDesk.mdb"; }
        }
    }
}
