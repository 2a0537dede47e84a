/*
 * Keeps one static list of product operations waiting for the coder; it is shared by all callers
 * and emptied by Init and BeforeNewTransaction. The start methods add an operation only when a
 * coder is configured and its Id is not already pending. DoFollowUp polls the issuing service and
 * drops the operations reported issued, and IsIssuingDone becomes true once the list is empty.
 * Follow-up polling can be switched off, but only by the window manager passed to Init.
 * BeginStopIssuing empties the list and reports whether anything was waiting.
 */
using System.Collections.Generic;
using System.Linq;
using Torvozo.CashDeskServices;

namespace Torvozo.CashDeskApplication
{
    /// <summary>
    /// The issuing of the tickets of the cash desk's operations on its coder: the operations
    /// started wait until the coder reports them issued (follow-up); without a coder configured
    /// every operation ends when it is sold.
    /// </summary>
    internal static class IssuingManager
    {
        private static readonly List<ProductOperationView> _pending = new List<ProductOperationView>();
        private static CashDeskWindowManager _manager;
        /// <summary>
        /// True by default, so polling works before any window manager switches it off.
        /// </summary>
        private static bool _followUpEnabled = true;

        internal static bool IsIssuingEnabled
        {
            // Needs both a configuration and device information; either one null counts as no
            // coder, which also makes IsAutomaticEndOfOperation true.
            get { return IssuingServiceManager.MyInstance.GetIssuingConfiguration() != null && IssuingServiceManager.MyInstance.GetIssuingDeviceInformations() != null; }
        }

        internal static void Init(CashDeskWindowManager manager)
        {
            _manager = manager;
            _pending.Clear();
        }

        internal static void EnableIssuingFollowUp(bool enable, CashDeskWindowManager manager)
        {
            // A call from any window manager other than the one given to Init is ignored.
            if (manager == _manager)
                _followUpEnabled = enable;
        }

        internal static void BeforeNewTransaction()
        {
            _pending.Clear();
        }

        internal static void StartTicketsIssuing(Context context, ProductOperationView productOperation)
        {
            // Operations are compared by Id, so starting the same operation twice, for instance
            // for a duplicate, queues it only once. A null operation, or no coder, adds nothing.
            if (IsIssuingEnabled && productOperation != null && !_pending.Any(o => o.Id == productOperation.Id))
                _pending.Add(productOperation);
        }

        internal static void StartTransactionTicketsIssuing(Context context, bool onlyNotIssued)
        {
            foreach (ProductOperationView productOperation in TransactionServiceManager.MyInstance.GetProductOperations(context.Login, context.Shift, context.Transaction))
                StartTicketsIssuing(context, productOperation);
        }

        internal static void DoDuplicateOfOperation(Context context, ProductOperationView productOperation)
        {
            StartTicketsIssuing(context, productOperation);
        }

        /// <summary>Drops the operations the coder has issued; true when one was.</summary>
        internal static bool DoFollowUp(Context context)
        {
            if (!_followUpEnabled)
                return false;
            // RemoveAll asks the service for each pending operation's status once. The result says
            // whether at least one was removed: three pending with one issued returns true and
            // leaves two.
            return _pending.RemoveAll(o => IssuingServiceManager.MyInstance.GetProductOperationIssuingStatus(context.Login, context.Shift, context.Transaction, o).Status == IssuingStatusEnum.Issued) > 0;
        }

        internal static bool IsIssuingDone()
        {
            return _pending.Count == 0;
        }

        internal static bool IsIssuingPaused()
        {
            return _pending.Any(o => IssuingServiceManager.MyInstance.GetProductOperationIssuingStatus(null, null, null, o).Status == IssuingStatusEnum.Paused);
        }

        internal static bool IsAutomaticEndOfOperation(Context context)
        {
            return !IsIssuingEnabled;
        }

        /// <summary>Stops the issuing of the operations not issued yet; false when none was waiting.</summary>
        internal static bool BeginStopIssuing(Context context)
        {
            // Read before clearing, since the count afterwards is always zero.
            bool stopping = _pending.Count > 0;
            _pending.Clear();
            return stopping;
        }

        internal static void FinishStopIssuing(Context context)
        {
        }
    }
}
