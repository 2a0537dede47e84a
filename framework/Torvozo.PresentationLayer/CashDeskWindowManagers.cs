/*
 * Declares the models behind the cash desk's windows. Each manager holds the state a form shows
 * and edits; the form reads that state, writes values back and calls the manager's methods when
 * buttons are pressed. Every settable property stores its value through Set, passing its own name
 * as a string. The forms in Dialogs.cs pass those same strings to OnRefresh and the Bind helpers,
 * so renaming a property means changing its string too. Subclasses supply the abstract checks
 * (login, online configuration, shift lists) and override the cash desk window's virtual defaults,
 * which are empty strings, Sale mode, null images and lists, and the manager's own CustomText
 * lines. File choices, waiting windows and card views leave a manager either as events or as a
 * direct run of the task.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using TorvoZo.Windows.Forms;

namespace Torvozo.CashDeskPresentationLayer
{
    /// <summary>
    /// The model of the cash desk window (FormCashDesk): its texts and lines, the transaction's
    /// rows, the action pad, the status items; what the window's buttons, keys and timers call.
    /// </summary>
    public abstract class CashDeskWindowManager : WindowManager
    {
        /// <summary>
        /// Shared black colour used by every line below except the end-of-transaction label, which
        /// is dark green.
        /// </summary>
        private static readonly Color _text = Color.Black;
        /// <summary>
        /// Each line starts with empty text. Sizes run from 10 for secondary lines to 18 bold for
        /// the transaction total. Only Text and Color can change later, because CustomText's Font
        /// has a private setter.
        /// </summary>
        private readonly CustomText _connection1stLine = new CustomText(new Font(FontFamily.GenericSansSerif, 11, FontStyle.Bold), string.Empty, _text);
        private readonly CustomText _connection2ndLine = new CustomText(new Font(FontFamily.GenericSansSerif, 10), string.Empty, _text);
        private readonly CustomText _endTransactionLabel = new CustomText(new Font(FontFamily.GenericSansSerif, 11, FontStyle.Bold), string.Empty, Color.DarkGreen);
        private readonly CustomText _b2BCustomerInfo = new CustomText(new Font(FontFamily.GenericSansSerif, 10), string.Empty, _text);
        private readonly CustomText _transactionAmountValue = new CustomText(new Font(FontFamily.GenericSansSerif, 18, FontStyle.Bold), string.Empty, _text);
        private readonly CustomText _currentOperationQuantity = new CustomText(new Font(FontFamily.GenericSansSerif, 16, FontStyle.Bold), string.Empty, _text);
        private readonly CustomText _currentOperationData1stLine = new CustomText(new Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold), string.Empty, _text);
        private readonly CustomText _currentOperationData2ndLine = new CustomText(new Font(FontFamily.GenericSansSerif, 10), string.Empty, _text);
        private readonly CustomText _currentOperationData3rdLine = new CustomText(new Font(FontFamily.GenericSansSerif, 10), string.Empty, _text);
        private readonly CustomText _currentOperationData4thLine = new CustomText(new Font(FontFamily.GenericSansSerif, 10), string.Empty, _text);
        private readonly CustomText _currentOperationUnitPrice = new CustomText(new Font(FontFamily.GenericSansSerif, 12), string.Empty, _text);
        private readonly CustomText _currentOperationPrice = new CustomText(new Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold), string.Empty, _text);
        /// <summary>
        /// These four fields back the notifying properties further down.
        /// </summary>
        private Operation _selectedOperation;
        /// <summary>
        /// Starts true, so a new manager is in sale mode until something sets this to false.
        /// </summary>
        private bool _currentOperationTypeIsSale = true;
        /// <summary>
        /// Starts at None (0): no action flag is set until a subclass or caller assigns one.
        /// </summary>
        private EnabledActions4CashDeskWindowEnum _enabledActions;
        private bool _isLocked;

        /// <summary>
        /// Raised only by OnDataCarrierViewWindowRequired. With no subscriber, the request goes
        /// nowhere.
        /// </summary>
        public event EventHandler<DataCarrierViewWindowEventArgs> DataCarrierViewWindowRequired;

        /// <summary>
        /// Virtual defaults that a subclass overrides for the parts its window uses. Until then,
        /// readers get empty text, Sale mode, or null images, lists and pad.
        /// </summary>
        public virtual string InformationDataMiddleLeft { get { return string.Empty; } }
        public virtual string InformationDataBottom { get { return string.Empty; } }
        public virtual string InformationDataMiddleRight { get { return string.Empty; } }
        public virtual string InformationDataTopRight { get { return string.Empty; } }
        public virtual LightsModeEnum LightsMode { get { return LightsModeEnum.Sale; } }
        public virtual Image ApplicationLogo { get { return null; } }
        public virtual Image TransactionImage { get { return null; } }
        /// <summary>
        /// These getters return this instance's own CustomText objects, not copies. A caller that
        /// changes Text or Color changes what every later read of the same line sees.
        /// </summary>
        public virtual CustomText Connection1stLine { get { return _connection1stLine; } }
        public virtual CustomText Connection2ndLine { get { return _connection2ndLine; } }
        /// <summary>
        /// Null by default, so a window that binds to it before a subclass supplies a list has no
        /// rows.
        /// </summary>
        public virtual BindingList<Operation> Operations { get { return null; } }
        public virtual bool ShowTransactionEnd { get { return false; } }
        public virtual CustomText EndTransactionLabel { get { return _endTransactionLabel; } }
        public virtual CustomText B2BCustomerInfo { get { return _b2BCustomerInfo; } }
        public virtual CustomText TransactionAmountValue { get { return _transactionAmountValue; } }
        public virtual CustomText CurrentOperationQuantity { get { return _currentOperationQuantity; } }
        public virtual CustomText CurrentOperationData1stLine { get { return _currentOperationData1stLine; } }
        public virtual CustomText CurrentOperationData2ndLine { get { return _currentOperationData2ndLine; } }
        public virtual CustomText CurrentOperationData3rdLine { get { return _currentOperationData3rdLine; } }
        public virtual CustomText CurrentOperationData4thLine { get { return _currentOperationData4thLine; } }
        public virtual CustomText CurrentOperationUnitPrice { get { return _currentOperationUnitPrice; } }
        public virtual CustomText CurrentOperationPrice { get { return _currentOperationPrice; } }
        public virtual ActionPad CashDeskPad { get { return null; } }

        /// <summary>The time of day at which the window calls DoDayChange.</summary>
        public virtual TimeSpan DayChangeTimeSpan { get { return TimeSpan.Zero; } }

        /// <summary>The period at which the window refreshes the status items (0 = never).</summary>
        public virtual int ChannelPadRefreshingIntervalInSeconds { get { return 0; } }
        /// <summary>
        /// The property defaults to null, as does GetServersStatus further down. A subclass
        /// overriding one does not change the other.
        /// </summary>
        public virtual List<Information> ServersStatus { get { return null; } }

        /// <summary>
        /// Virtual, so an override can add work around the store, but the base setter still passes
        /// the "SelectedOperation" name to Set.
        /// </summary>
        public virtual Operation SelectedOperation
        {
            get { return _selectedOperation; }
            set { Set(ref _selectedOperation, value, "SelectedOperation"); }
        }

        public virtual bool CurrentOperationTypeIsSale
        {
            get { return _currentOperationTypeIsSale; }
            set { Set(ref _currentOperationTypeIsSale, value, "CurrentOperationTypeIsSale"); }
        }

        /// <summary>
        /// Flags combine bitwise. For example, EnableButtonValidate | EnableButtonClose is 1 + 4 =
        /// 5. Test a single action with HasFlag or a bit mask rather than equality.
        /// </summary>
        public EnabledActions4CashDeskWindowEnum EnabledActions
        {
            get { return _enabledActions; }
            set { Set(ref _enabledActions, value, "EnabledActions"); }
        }

        /// <summary>
        /// Set with the "IsLocked" name like the others; this class gives the flag no further
        /// meaning.
        /// </summary>
        public bool IsLocked
        {
            get { return _isLocked; }
            set { Set(ref _isLocked, value, "IsLocked"); }
        }

        /// <summary>
        /// Both default to null. A status refresh driven by ChannelPadRefreshingIntervalInSeconds
        /// gets nothing until a subclass overrides these.
        /// </summary>
        public virtual List<Information> GetServersStatus() { return null; }
        public virtual List<Information> GetAdditionalInformations() { return null; }
        /// <summary>
        /// No-op hooks for the info areas and the four status images; subclasses override the ones
        /// their window offers.
        /// </summary>
        public virtual void ShowWholeInformationDataMiddleLeft() { }
        public virtual void ShowWholeInformationDataBottom() { }
        public virtual void ShowWholeInformationDataMiddleRight() { }
        public virtual void ShowWholeInformationDataTopRight() { }
        public virtual void ShowWholeInformationDataStatusImageA() { }
        public virtual void ShowWholeInformationDataStatusImageB() { }
        public virtual void ShowWholeInformationDataStatusImageC() { }
        public virtual void ShowWholeInformationDataStatusImageD() { }
        /// <summary>
        /// Operation hooks take string identifiers. These are the values carried in
        /// Operation.Identifier and Operation.TransactionIdentifier.
        /// </summary>
        public virtual void AddCurrentOperation() { }
        public virtual void EditOperation(string operationId) { }
        public virtual void ShowOperationDetails(string operationId) { }
        public virtual void ShowTransactionDetails(string transactionId) { }
        public virtual void DeleteOperation(string operationId) { }

        /// <summary>The window calls it when it closes: false keeps it open.</summary>
        public virtual bool FinishProcess() { return true; }
        /// <summary>
        /// No-op defaults. The default FinishProcess returning true means the base class never
        /// blocks closing.
        /// </summary>
        public virtual void ProcessKeyPress(KeyPressEventArgs e) { }
        public virtual void DoDayChange() { }
        public virtual void OnShown() { }

        /// <summary>Runs the task while its waiting window is shown.</summary>
        public virtual void OnWaitingFormRequired(WaitingFormEventArgs e)
        {
            // Run passes the task, timeout, progress and abortable settings to DoAbortableWork,
            // then copies the task's CancelledByUser into e. Callers should read e.CancelledByUser
            // only after this returns.
            e.Run();
        }

        public virtual void OnDataCarrierViewWindowRequired(DataCarrierViewWindowEventArgs e)
        {
            // Copying the delegate to a local means a handler removed between the null check and
            // the call cannot cause a null call.
            EventHandler<DataCarrierViewWindowEventArgs> handler = DataCarrierViewWindowRequired;
            if (handler != null)
                handler(this, e);
        }
    }

    /// <summary>The model of the coder maintenance dialog: the coder's identity and what it can do.</summary>
    public abstract class CoderMaintenanceWindowManager : SecondaryWindowManager
    {
        /// <summary>
        /// Backing fields for the coder dialog: three action switches plus the device's serial
        /// number and version text.
        /// </summary>
        private bool _cleanThermoHeadEnabled;
        private bool _testThermoHeadEnabled;
        private bool _updateFirmwareEnabled;
        private string _deviceSerialNumber;
        private string _deviceVersion;

        /// <summary>
        /// Raised through OnOpenFileDialogRequired. The handler writes FileName and DialogResult
        /// back into the same args object, which the caller then reads.
        /// </summary>
        public event EventHandler<OpenFileDialogEventArgs> OpenFileDialogRequired;

        /// <summary>
        /// Each switch and device text goes through Set under its own name, so the dialog can
        /// follow changes.
        /// </summary>
        public bool CleanThermoHeadEnabled { get { return _cleanThermoHeadEnabled; } set { Set(ref _cleanThermoHeadEnabled, value, "CleanThermoHeadEnabled"); } }
        public bool TestThermoHeadEnabled { get { return _testThermoHeadEnabled; } set { Set(ref _testThermoHeadEnabled, value, "TestThermoHeadEnabled"); } }
        public bool UpdateFirmwareEnabled { get { return _updateFirmwareEnabled; } set { Set(ref _updateFirmwareEnabled, value, "UpdateFirmwareEnabled"); } }
        public string DeviceSerialNumber { get { return _deviceSerialNumber; } set { Set(ref _deviceSerialNumber, value, "DeviceSerialNumber"); } }
        public string DeviceVersion { get { return _deviceVersion; } set { Set(ref _deviceVersion, value, "DeviceVersion"); } }

        /// <summary>
        /// The three coder actions that a concrete manager must implement.
        /// </summary>
        public abstract void OnCleanThermoHead();
        public abstract void OnTestThermoHead();
        public abstract void OnUpdateFirmware();

        public virtual void OnOpenFileDialogRequired(OpenFileDialogEventArgs e)
        {
            // Same copy-then-call pattern as the cash desk window's event. With no subscriber, e
            // keeps its initial FileName and DialogResult.
            EventHandler<OpenFileDialogEventArgs> handler = OpenFileDialogRequired;
            if (handler != null)
                handler(this, e);
        }

        /// <summary>Runs the task while its waiting window is shown.</summary>
        public virtual void OnWaitingFormRequired(WaitingFormEventArgs e)
        {
            // Same as the cash desk window: runs the task through the args and records whether the
            // user cancelled it.
            e.Run();
        }
    }

    /// <summary>
    /// The model of the online configuration dialog: the standard and extended configurations of
    /// the server and their services, the cash desk's client user and point of sale, the key
    /// reader. The window checks a service when it is edited and the whole before OK.
    /// </summary>
    public abstract class OnLineConfigurationWindowManager : SecondaryWindowManager
    {
        /// <summary>
        /// The standard configuration: server, port, timeout, secured-protocol switch and its
        /// service list.
        /// </summary>
        private bool _useStandardConfiguration;
        private string _standardConfigurationServer;
        private int _standardConfigurationPortNumber;
        private int _standardConfigurationTimeoutInSeconds;
        private bool _standardConfigurationUseSecuredProtocol;
        private OnLineService[] _standardConfigurationOnLineServices;
        /// <summary>
        /// The extended configuration, with the same shape as the standard one.
        /// </summary>
        private bool _useExtendedConfiguration;
        private string _extendedConfigurationServer;
        private int _extendedConfigurationPortNumber;
        private int _extendedConfigurationTimeoutInSeconds;
        private bool _extendedConfigurationUseSecuredProtocol;
        private OnLineService[] _extendedConfigurationOnLineServices;
        /// <summary>
        /// Whether the extended configuration may be used at all.
        /// </summary>
        private bool _isExtendedConfigurationAllowed;
        /// <summary>
        /// The client, user and point-of-sale identity fields. The first one is a label text, not a
        /// value.
        /// </summary>
        private string _clientShortNameLabel;
        private string _clientShortName;
        private string _clientUserShortName;
        private string _clientUserPassword;
        private string _pointOfSaleShortName;
        /// <summary>
        /// Key login switch, plus the reader types and ports offered and the one chosen for each.
        /// </summary>
        private bool _useKeyLogin;
        private OneToOneRelationStruct[] _availableKeyLoginReaderTypes;
        private OneToOneRelationStruct _keyLoginReaderType;
        private OneToOneRelationStruct[] _availableKeyLoginPorts;
        private OneToOneRelationStruct _keyLoginPort;
        /// <summary>
        /// Null means no field has been requested.
        /// </summary>
        private Controls4OnLineConfigurationWindowEnum? _focusedControl;

        /// <summary>
        /// Each property passes its own name to Set. The validity enums have a member per field
        /// (server, port number, timeout, service, address), so each result points to a specific
        /// property.
        /// </summary>
        public bool UseStandardConfiguration { get { return _useStandardConfiguration; } set { Set(ref _useStandardConfiguration, value, "UseStandardConfiguration"); } }
        public string StandardConfigurationServer { get { return _standardConfigurationServer; } set { Set(ref _standardConfigurationServer, value, "StandardConfigurationServer"); } }
        public int StandardConfigurationPortNumber { get { return _standardConfigurationPortNumber; } set { Set(ref _standardConfigurationPortNumber, value, "StandardConfigurationPortNumber"); } }
        public int StandardConfigurationTimeoutInSeconds { get { return _standardConfigurationTimeoutInSeconds; } set { Set(ref _standardConfigurationTimeoutInSeconds, value, "StandardConfigurationTimeoutInSeconds"); } }
        public bool StandardConfigurationUseSecuredProtocol { get { return _standardConfigurationUseSecuredProtocol; } set { Set(ref _standardConfigurationUseSecuredProtocol, value, "StandardConfigurationUseSecuredProtocol"); } }
        /// <summary>
        /// The services array is replaced as a whole. Editing an element in place does not go
        /// through this setter, so no Set call happens for that change.
        /// </summary>
        public OnLineService[] StandardConfigurationOnLineServices { get { return _standardConfigurationOnLineServices; } set { Set(ref _standardConfigurationOnLineServices, value, "StandardConfigurationOnLineServices"); } }
        public bool UseExtendedConfiguration { get { return _useExtendedConfiguration; } set { Set(ref _useExtendedConfiguration, value, "UseExtendedConfiguration"); } }
        public string ExtendedConfigurationServer { get { return _extendedConfigurationServer; } set { Set(ref _extendedConfigurationServer, value, "ExtendedConfigurationServer"); } }
        public int ExtendedConfigurationPortNumber { get { return _extendedConfigurationPortNumber; } set { Set(ref _extendedConfigurationPortNumber, value, "ExtendedConfigurationPortNumber"); } }
        public int ExtendedConfigurationTimeoutInSeconds { get { return _extendedConfigurationTimeoutInSeconds; } set { Set(ref _extendedConfigurationTimeoutInSeconds, value, "ExtendedConfigurationTimeoutInSeconds"); } }
        public bool ExtendedConfigurationUseSecuredProtocol { get { return _extendedConfigurationUseSecuredProtocol; } set { Set(ref _extendedConfigurationUseSecuredProtocol, value, "ExtendedConfigurationUseSecuredProtocol"); } }
        public OnLineService[] ExtendedConfigurationOnLineServices { get { return _extendedConfigurationOnLineServices; } set { Set(ref _extendedConfigurationOnLineServices, value, "ExtendedConfigurationOnLineServices"); } }
        /// <summary>
        /// Controls whether the extended-configuration properties may be used. The validity enum
        /// has InvalidUsageOfExtendedConfiguration for that case.
        /// </summary>
        public bool IsExtendedConfigurationAllowed { get { return _isExtendedConfigurationAllowed; } set { Set(ref _isExtendedConfigurationAllowed, value, "IsExtendedConfigurationAllowed"); } }
        public string ClientShortNameLabel { get { return _clientShortNameLabel; } set { Set(ref _clientShortNameLabel, value, "ClientShortNameLabel"); } }
        public string ClientShortName { get { return _clientShortName; } set { Set(ref _clientShortName, value, "ClientShortName"); } }
        public string ClientUserShortName { get { return _clientUserShortName; } set { Set(ref _clientUserShortName, value, "ClientUserShortName"); } }
        public string ClientUserPassword { get { return _clientUserPassword; } set { Set(ref _clientUserPassword, value, "ClientUserPassword"); } }
        public string PointOfSaleShortName { get { return _pointOfSaleShortName; } set { Set(ref _pointOfSaleShortName, value, "PointOfSaleShortName"); } }
        public bool UseKeyLogin { get { return _useKeyLogin; } set { Set(ref _useKeyLogin, value, "UseKeyLogin"); } }
        /// <summary>
        /// Each choice is a pair: the array of options offered and the single option selected, both
        /// of type OneToOneRelationStruct.
        /// </summary>
        public OneToOneRelationStruct[] AvailableKeyLoginReaderTypes { get { return _availableKeyLoginReaderTypes; } set { Set(ref _availableKeyLoginReaderTypes, value, "AvailableKeyLoginReaderTypes"); } }
        public OneToOneRelationStruct KeyLoginReaderType { get { return _keyLoginReaderType; } set { Set(ref _keyLoginReaderType, value, "KeyLoginReaderType"); } }
        public OneToOneRelationStruct[] AvailableKeyLoginPorts { get { return _availableKeyLoginPorts; } set { Set(ref _availableKeyLoginPorts, value, "AvailableKeyLoginPorts"); } }
        public OneToOneRelationStruct KeyLoginPort { get { return _keyLoginPort; } set { Set(ref _keyLoginPort, value, "KeyLoginPort"); } }

        /// <summary>The field the window puts the focus on when it opens (none: the first).</summary>
        public Controls4OnLineConfigurationWindowEnum? FocusedControl { get { return _focusedControl; } set { Set(ref _focusedControl, value, "FocusedControl"); } }

        /// <summary>
        /// Builds the text address of one service from its fields; the implementation is up to the
        /// subclass.
        /// </summary>
        public abstract string GetOnLineServiceFullAddress(OnLineService onLineService);
        /// <summary>
        /// Returns one OnLineServiceValidityEnum member. Valid is its first member, value 0; the
        /// others name the field at fault or plain Invalid.
        /// </summary>
        public abstract OnLineServiceValidityEnum IsOnLineServiceValid(OnLineService onLineService);
        /// <summary>
        /// Checks the whole dialog. The result can point to the standard or extended configuration,
        /// the client fields, or the key reader.
        /// </summary>
        public abstract OnLineConfigurationValidityEnum IsOnLineConfigurationValid();
    }

    /// <summary>The model of the login dialog: the user (key) and password typed; the window confirms through ConfirmLogin.</summary>
    public abstract class LoginWindowManager : SecondaryWindowManager
    {
        /// <summary>
        /// _keyEnabled starts true, so the user field is editable unless a subclass disables it.
        /// </summary>
        private string _key;
        private string _password;
        private bool _keyEnabled = true;
        private Controls4LoginWindowEnum? _focusedControl;

        /// <summary>
        /// Bound by FormLogin as text fields under the names "Key" and "Password".
        /// </summary>
        public string Key { get { return _key; } set { Set(ref _key, value, "Key"); } }
        public string Password { get { return _password; } set { Set(ref _password, value, "Password"); } }

        /// <summary>False when the user is given (unlocking): only the password is typed.</summary>
        public bool KeyEnabled { get { return _keyEnabled; } set { Set(ref _keyEnabled, value, "KeyEnabled"); } }
        /// <summary>
        /// When null, FormLogin chooses the key box if KeyEnabled is true, otherwise the password
        /// box.
        /// </summary>
        public Controls4LoginWindowEnum? FocusedControl { get { return _focusedControl; } set { Set(ref _focusedControl, value, "FocusedControl"); } }

        /// <summary>Checks what was typed: true when the login is valid and the window may close with OK.</summary>
        public abstract bool ConfirmLogin();
    }

    /// <summary>The model of the coder (issuing) configuration dialog: protocol, region and reader with their passwords.</summary>
    public class IssuingConfigurationWindowManager : SecondaryWindowManager
    {
        /// <summary>
        /// Backing fields for the issuing dialog. The protocol is chosen from the offered list; the
        /// other four values are free text.
        /// </summary>
        private OneToOneRelationStruct[] _availableConnectionProtocols;
        private OneToOneRelationStruct _connectionProtocol;
        private string _regionId;
        private string _regionPassword;
        private string _readerId;
        private string _readerPassword;
        private Controls4IssuingConfigurationWindowEnum? _focusedControl;

        public OneToOneRelationStruct[] AvailableConnectionProtocols { get { return _availableConnectionProtocols; } set { Set(ref _availableConnectionProtocols, value, "AvailableConnectionProtocols"); } }
        public OneToOneRelationStruct ConnectionProtocol { get { return _connectionProtocol; } set { Set(ref _connectionProtocol, value, "ConnectionProtocol"); } }
        public string RegionId { get { return _regionId; } set { Set(ref _regionId, value, "RegionId"); } }
        public string RegionPassword { get { return _regionPassword; } set { Set(ref _regionPassword, value, "RegionPassword"); } }
        public string ReaderId { get { return _readerId; } set { Set(ref _readerId, value, "ReaderId"); } }
        public string ReaderPassword { get { return _readerPassword; } set { Set(ref _readerPassword, value, "ReaderPassword"); } }
        /// <summary>
        /// When null, FormIssuingConfiguration focuses the connection protocol choice.
        /// </summary>
        public Controls4IssuingConfigurationWindowEnum? FocusedControl { get { return _focusedControl; } set { Set(ref _focusedControl, value, "FocusedControl"); } }
    }

    /// <summary>The model of the shift choice: an accounting date, then one of its shifts.</summary>
    public abstract class SelectShiftWindowManager : SecondaryWindowManager
    {
        /// <summary>
        /// _goBackAfterAction starts true, so returning to the shift choice is the default.
        /// </summary>
        private DateTime[] _accountingDates;
        private DateTime _selectedAccountingDate;
        private ShiftItem[] _shifts;
        private ShiftItem _selectedShift;
        private bool _goBackAfterAction = true;

        /// <summary>
        /// Only subclasses can fill the dates. FormSelectShift reads them once, when it is built.
        /// </summary>
        public DateTime[] AccountingDates { get { return _accountingDates; } protected set { Set(ref _accountingDates, value, "AccountingDates"); } }

        public DateTime SelectedAccountingDate
        {
            get { return _selectedAccountingDate; }
            set
            {
                // The date is stored first, then the shift list is rebuilt from it.
                Set(ref _selectedAccountingDate, value, "SelectedAccountingDate");
                // GetShifts runs on every assignment, whatever Set does with an unchanged date, so
                // the shift list is always rebuilt here.
                Shifts = GetShifts(value);
            }
        }

        /// <summary>
        /// The private setter means the list changes only through SelectedAccountingDate.
        /// </summary>
        public ShiftItem[] Shifts { get { return _shifts; } private set { Set(ref _shifts, value, "Shifts"); } }
        public ShiftItem SelectedShift { get { return _selectedShift; } set { Set(ref _selectedShift, value, "SelectedShift"); } }

        /// <summary>Back to this choice when the work on the shift chosen ends.</summary>
        public bool GoBackAfterAction { get { return _goBackAfterAction; } set { Set(ref _goBackAfterAction, value, "GoBackAfterAction"); } }

        /// <summary>
        /// Returns the shifts of one accounting date. FormSelectShift shows a null result as an
        /// empty list.
        /// </summary>
        protected abstract ShiftItem[] GetShifts(DateTime accountingDate);
    }

    /// <summary>The model of the report window: the report shown.</summary>
    public class ReportsWindowManager : SecondaryWindowManager
    {
        /// <summary>
        /// The report document that FormReports hands to its viewer whenever "Report" is refreshed.
        /// </summary>
        private ReportDocument _report;

        public ReportDocument Report { get { return _report; } set { Set(ref _report, value, "Report"); } }
    }
}
