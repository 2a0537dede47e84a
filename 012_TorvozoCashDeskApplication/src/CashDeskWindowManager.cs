/*
 * Holds the state of the cash desk window as private fields of a partial class that derives from
 * the presentation-layer window manager. The fields cover the selected date, time, deposit, medium
 * and feeding modes; the customer, catalog and product context of the operation being entered; the
 * operation table and its bound display list; order-closing and data-carrier recycling progress;
 * refresh flags; and the text elements shown on screen. Win32 imports for finding a window,
 * restoring it and bringing it to the front sit beside the SW_RESTORE show command. Two accessors
 * return the action pad's start and favourite panels.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Runtime.InteropServices;
using System.Threading;
using System.Timers;
using System.Windows.Forms;

using TorvoZo.Windows.Forms;
using Torvozo.Helpers;
using Torvozo.Services;
using LoginView = Torvozo.CashDeskServices.LoginView;
using Torvozo.Internationalization;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.ConfiguratorApplication;
using Torvozo.CRMApplication;
using Torvozo.PresentationLayer;

namespace Torvozo.CashDeskApplication
{
	partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
	{
		private const int _cLocalizationDomain = 0;
		#region Date / Time modes

		/// <summary>
		/// The modes start at today, now, no deposit, key card and no frontal feeding.
		/// </summary>
		private DateMode _dateMode = DateMode.Today;
		private TimeMode _timeMode = TimeMode.Now;
		DepositMode _depositMode = DepositMode.None;
		TicketMediumTypeMode _ticketMediumTypeMode = TicketMediumTypeMode.Keycard;
		FrontalFeedingMode _frontalFeedingMode = FrontalFeedingMode.None;

		#endregion Date / Time modes

		#region Current data for transactions

		// Note: this is the Company of the cash desk or the B2CCustomer of the ticketing mediums :

		private CompanyView _company;

		private SaleProfileView _saleProfile;

		private B2CCustomerView _b2cCustomer;
		private B2BCustomerView _b2bCustomer;
		private CatalogView _catalog;
		private PriceCategoryView _priceCategory;
		private ProductCategoryView _productCategory;
		private ConsumerCategoryView _consumerCategory;
		private ValidityCategoryView _validityCategory;
		private ProductView _product;
		private Context _currentContext;
		private CurrentProductOperationPriceCalculator _currentProductOperationPriceCalculator;
		private string _currentOperationData2ndLineAdditionalInfo;
		private string _currentOperationData3rdLineText;	// Can contain a product NAME (issue) or an ARTICLE reference
		private string _currentOperationUnitPriceText;
		private string _currentOperationPriceText;

		/// <summary>
		/// Kept as decimal so that money totals are held in base ten and do not pick up binary
		/// floating-point rounding errors.
		/// </summary>
		private decimal _transactionAmountInMainCurrency;
		#endregion Current data for transactions

		#region ActionPad Panels
		private Control _actionPadStartPanel;
		private Control _actionPadFavoriteCustomPanel;
		#endregion Action pad panels

		#region Transaction operations managing vars

		// Operations are associated to a product code (table id) :
		Dictionary<string, Operation> _operations;

		// The operations to display in the CashDeskPad's RTFOperations control :
		BindingList<Operation> _operationsToDisplay;

		bool _haveToEmptyOperationsToShow;

		#endregion Transaction operations managing vars

		#region Final transaction data
		private TransactionView _lastTransaction;

		#endregion Final transaction data

		#region Invoice report

		private InvoiceReportView[] _invoiceReports;

		private bool _invoiceOnDemand;

		#endregion Invoice report

		private Font _cashDeskPadBoldFont;

		#region B2B Login data

		/// <summary>
		/// LoginView here is the alias declared among the usings. It is bound to the
		/// CashDeskServices type rather than to any same-named type in the other imported
		/// namespaces.
		/// </summary>
		private LoginView _cashierLogin;

		#endregion B2B Login data

		#region Notifications

		/// <summary>
		/// Fully qualified because System.Timers is also imported and defines its own Timer. The
		/// Windows Forms timer raises Tick on the UI thread, so its handler can touch controls
		/// without marshalling.
		/// </summary>
		private System.Windows.Forms.Timer _tmrNotifications;

		private int _checkNotificationsInterval;

		private List<Information> _lastGetServersStatus;

		#endregion Notification

		#region Order Payments

		private OrderView _capturingOrder;

		#endregion Order Payments

		#region Close Orders

		private bool _closingOrders;

		private List<OrderView> _ordersToClose;

		private List<OrderPaymentView> _orderPaymentsToClose;

		private bool _callValidateCloseOrderPayments;

		private string _endOrderTransactionLabel;

		private int _ordersIndex;

		private int _ordersQuantity;

		private OrderView _currentIssuingOrder;

		private List<string> _closedOrderIdsToProduceLettersAndLabels;

		#endregion Close Orders
		#region Follow up PROCESS
		/// <summary>
		/// Also the Windows Forms timer, not System.Timers.Timer, so Tick runs on the UI thread
		/// alongside the rest of the form's event handling.
		/// </summary>
		private System.Windows.Forms.Timer tmrFollowUp;
		#endregion Follow up PROCESS

		#region Enable Actions

		private bool _waitClearIssuingDone;

		private bool _waitIssuingDoneNewTransaction;

		private bool _waitRefreshFromConstructor;

		private bool _waitEnabledActionsRefreshFromUserAction;

		private bool _refreshEnabledActionsNeeded;

		private bool _waitActionPadRefreshFromActionButtonClick;

		private bool _refreshActionPadNeeded;

		private bool _actionPadAllowEmptyListOfData;

		#endregion Enable Actions

		// If the operation is valid isCurrentOperationValid returns TRUE
		// If the operation is NOT valid isCurrentOperationValid returns FALSE, this variable is used to disable the ADD/AMEND button
		private bool _isCurrentOperationValid;
		private CustomText _connection1stLine;
		private CustomText _connection2ndLine;
		private bool _showTransactionEnd; 
		private CustomText _endTransactionLabel;
		private CustomText _b2BCustomerInfo;
		private CustomText _transactionAmountValue;
		private CustomText _currentOperationQuantity;
		private CustomText _currentOperationData1stLine;
		private CustomText _currentOperationData2ndLine;
		private CustomText _currentOperationData3rdLine;
		private CustomText _currentOperationData4thLine;
		private CustomText _currentOperationUnitPrice;
		private CustomText _currentOperationPrice;

		private bool _withQuantityConcat;
		private bool ChangePriceCategoryForFlexible;

		#region Data carrier recycling

		private AttributeView _recyclingMedium;
		private DataCarrierView _toRecycleDataCarrier;
		private RecycleDataCarrierValidationView _validateRecycleDataCarrierResult;
		private StandardMessageBoxButtons _validateRecycleDataCarrierAnswer;
		private ValidationView _recycleDataCarrierResult;
		private bool _toRecycleDataCarrierEjectionNeeded;
		private ValidationView _ejectRecycledDataCarrierResult;
		private int _recycledDataCarriersNumber;
		private int _totalDataCarriersNumber;

		#endregion Data carrier recycling

		#region Consts and Enums

		/// <summary>
		/// SetLastError = true lets Marshal.GetLastWin32Error report why a lookup failed.
		/// FindWindow returns IntPtr.Zero when no top-level window matches the class and title, and
		/// a null argument matches any value.
		/// </summary>
		[DllImport("user32.dll", SetLastError = true)]
		private static extern IntPtr FindWindow(string className, string windowName);

		/// <summary>
		/// Returns false when Windows refuses to activate the window, so a caller cannot assume the
		/// window came to the front.
		/// </summary>
		[DllImport("user32.dll")]
		private static extern bool SetForegroundWindow(IntPtr hWnd);

		/// <summary>
		/// Posts the show command to the window's own thread and returns without waiting for it to
		/// run. This avoids blocking when the target window belongs to another process.
		/// </summary>
		[DllImport("user32.dll")]
		private static extern bool ShowWindowAsync(IntPtr hWnd, int nCmdShow);

		/// <summary>
		/// Returns true while the window is minimized. It is the check that decides whether a
		/// restore is needed before the window is brought forward.
		/// </summary>
		[DllImport("user32.dll")]
		private static extern bool IsIconic(IntPtr hWnd);

		/// <summary>
		/// The standard Win32 show command that restores a minimized or maximized window to its
		/// previous size and position. It is meant as the nCmdShow argument of ShowWindowAsync.
		/// </summary>
		const int SW_RESTORE = 9;

		#endregion Consts and Enums
		
		// Methods
		private Control GetActionPadStartPanel()
		{ return _actionPadStartPanel; }

		private Control GetActionPadFavoriteCustomPanel()
		{ return _actionPadFavoriteCustomPanel; }

	} // class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager

} // namespace Torvozo.CashDeskApplication
