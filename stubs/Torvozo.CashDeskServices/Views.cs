// Stand-in for the cash desk back end: the views (data objects) its services take and answer.
using System;
using System.Drawing;
using Torvozo.Services;

namespace Torvozo.CashDeskServices
{
    /// <summary>The current login, shift, transaction and operation; any of them may be null.</summary>
    public class Context
    {
        public Context(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            Login = login;
            Shift = shift;
            Transaction = transaction;
            ProductOperation = productOperation;
        }

        public LoginView Login { get; set; }
        public ShiftView Shift { get; set; }
        public TransactionView Transaction { get; set; }
        public ProductOperationView ProductOperation { get; set; }
    }

    /// <summary>A login of this cash desk: Id is the user's short name.</summary>
    public class LoginView : BaseView
    {
        public string CompanyId { get; set; }
        public string CultureId { get; set; }
        public Image Image { get; set; }
        public object ImagePlacement { get; set; }
        public LoginModeEnum LoginMode { get; set; }
        public string SaleProfileId { get; set; }
        public string SaleProfilePassword { get; set; }
        public string UserId { get; set; }

        public Torvozo.Services.LoginView GetServicesLogin()
        {
            return new Torvozo.Services.LoginView { Id = Id, StringRepresentation = StringRepresentation };
        }
    }

    public class LoginValidationView
    {
        public LoginValidationValueEnum Value { get; set; }
        public string Message { get; set; }
    }

    /// <summary>The result of a start-up stage: one part per stage, AllIsOK when every part is Ok_0.</summary>
    public class CashDeskLoadingValidationView
    {
        public bool AllIsOK
        {
            get { return LoginValidation == LoginValidationValueEnum.Ok_0 && OnLineConfigurationValidation == OnLineConfigurationValidationValueEnum.Ok_0 && IssuingConfigurationValidation == IssuingConfigurationValidationValueEnum.Ok_0; }
        }

        public string Message { get; set; }
        public object DetailType { get; set; }
        public object Details { get; set; }
        public LoginValidationValueEnum LoginValidation { get; set; }
        public OnLineConfigurationValidationValueEnum OnLineConfigurationValidation { get; set; }
        public IssuingConfigurationValidationValueEnum IssuingConfigurationValidation { get; set; }
    }

    public class OnLineConfigurationView
    {
        public bool UseStandardConfiguration { get; set; }
        public string StandardConfigurationServer { get; set; }
        public int StandardConfigurationPortNumber { get; set; }
        public int StandardConfigurationTimeoutInSeconds { get; set; }
        public bool StandardConfigurationUseSecuredProtocol { get; set; }
        public bool UseExtendedConfiguration { get; set; }
        public string ExtendedConfigurationServer { get; set; }
        public int ExtendedConfigurationPortNumber { get; set; }
        public int ExtendedConfigurationTimeoutInSeconds { get; set; }
        public bool ExtendedConfigurationUseSecuredProtocol { get; set; }
        public string ClientShortName { get; set; }
        public string ClientUserShortName { get; set; }
        public string ClientUserPassword { get; set; }
        public string PointOfSaleShortName { get; set; }
        public bool UseKeyLogin { get; set; }
        public string KeyLoginReaderTypeId { get; set; }
        public string KeyLoginPortId { get; set; }
    }

    public class OnLineConfigurationValidationView
    {
        public OnLineConfigurationValidationValueEnum Value { get; set; }
        public string Message { get; set; }
    }

    public class OnLineServiceView : BaseView
    {
        private OnLineServiceView()
        {
        }

        public OnLineServiceView(string id, string stringRepresentation)
        {
            Id = id;
            StringRepresentation = stringRepresentation;
        }

        public OnLineServiceTypeEnum Type { get; set; }
        public string Server { get; set; }
        public int PortNumber { get; set; }
        public bool UseSecuredProtocol { get; set; }
        public string ServiceAddress { get; set; }
        public int TimeoutInSeconds { get; set; }
    }

    public class OnLineServiceValidationView
    {
        public OnLineServiceValidationValueEnum Value { get; set; }
        public string Message { get; set; }
    }

    public class OnLineServiceShortView : BaseView
    {
        public Image AvailabilityImage { get; set; }
        public string AvailabilityString { get; set; }
    }

    public class ServerNotificationView : BaseView
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public SeverityTypeEnum Severity { get; set; }
        public DateTime FromTimestamp { get; set; }
        public DateTime ToTimestamp { get; set; }
    }

    public class ConfigurationView : BaseView
    {
        public SettingsLevelEnum Level { get; set; }
    }

    /// <summary>The coder (issuing device): its connection, region and reader, and the media settings.</summary>
    public class IssuingConfigurationView : ConfigurationView
    {
        public string ConnectionProtocol { get; set; }
        public string RegionId { get; set; }
        public string RegionPassword { get; set; }
        public string ReaderId { get; set; }
        public string ReaderPassword { get; set; }
        public IssuingMediaConfigurationView[] IssuingMediaConfigurations { get; set; }
        public IssuingMediaPrintConfigurationView[] IssuingMediaPrintConfigurations { get; set; }
    }

    public class IssuingMediaConfigurationView
    {
    }

    public class IssuingMediaPrintConfigurationView
    {
    }

    public class IssuingConfigurationValidationView
    {
        public IssuingConfigurationValidationValueEnum Value { get; set; }
        public string Message { get; set; }
    }

    public class IssuingDeviceInformationView
    {
        public string SerialNumber { get; set; }
        public string VersionString { get; set; }
    }

    /// <summary>A device configuration: the device and the channel (serial device path, or host:port) it is reached on.</summary>
    public class DeviceConfigurationView : ConfigurationView
    {
        public object CommunicationChannel { get; set; }
        public string DeviceId { get; set; }
    }

    public class FiscalDeviceConfigurationView : DeviceConfigurationView
    {
    }

    public class PaymentTerminalConfigurationView : DeviceConfigurationView
    {
    }

    public class CustomerDisplayConfigurationView : DeviceConfigurationView
    {
    }

    public class ReceiptConfigurationView : ConfigurationView
    {
        public object AutomaticReceipts { get; set; }
        public object OnDemandReceipts { get; set; }
        public string Comment { get; set; }
    }

    public class EMailConfigurationView : ConfigurationView
    {
        public string ShipperAddress { get; set; }
        public string SMTPServerAddress { get; set; }
        public int SMTPPortNumber { get; set; }
        public string Login { get; set; }
        public string Password { get; set; }
        public bool UseSSLEncryption { get; set; }
        public string FeedbackEMailAddress { get; set; }
    }

    public class TraceConfigurationView
    {
        public object TraceLevel { get; set; }
    }

    public class PreferencesView
    {
        public int CheckOnLineStatusInMinutes { get; set; }
        public int DeadlineBeforeProductionInMinutes { get; set; }
        public bool IsDynamicPricing { get; set; }
    }

    public class FirmwareUpdateView : BaseView
    {
        public string Filename { get; set; }
        public string SubDeviceId { get; set; }
        public string Version { get; set; }
    }

    public class ShiftView : BaseView
    {
        public string CashDeskId { get; set; }
        public string UserId { get; set; }
        public DateTime OpenDate { get; set; }
        public DateTime AccountingDate { get; set; }
        public DateTime CloseDate { get; set; }
    }

    public class ShiftPreferenceView
    {
        public bool DisplayTurnover { get; set; }
    }

    public class CompanyView : BaseView
    {
    }

    public class SaleProfileView : BaseView
    {
    }

    public class CurrencyView : BaseView
    {
        public string Symbol { get; set; }
    }

    public class TransactionView : BaseView
    {
        public string ShiftId { get; set; }
        public string OrderId { get; set; }
        public string B2BCustomerId { get; set; }
        public string DataCarrierId { get; set; }
        public decimal Amount { get; set; }
        public bool Closed { get; set; }
    }

    public class ProductOperationView : BaseView
    {
        public string TransactionId { get; set; }
        public ProductOperationTypeEnum Type { get; set; }
        public string ApplicationId { get; set; }
        public string B2CCustomerId { get; set; }
        public string CatalogId { get; set; }
        public string PriceCategoryId { get; set; }
        public string ProductCategoryId { get; set; }
        public string ConsumerCategoryId { get; set; }
        public string ValidityCategoryId { get; set; }
        public string ProductId { get; set; }
        public string CurrencyId { get; set; }
        public string DataCarrierId { get; set; }
        public string MainProductOperationId { get; set; }
        public string SourceId { get; set; }
        public string[] SourceParameterIds { get; set; }
        public string PrimaryShortStringRepresentation { get; set; }
        public string SecondaryShortStringRepresentation { get; set; }
        public int Quantity { get; set; }
        public int QuantityPerMainProduct { get; set; }
        public decimal UnitPrice { get; set; }
        public decimal Amount { get; set; }
        public decimal VariableValue { get; set; }
        public bool NoUnitPrice { get; set; }
        public bool Deposit { get; set; }
        public bool ForceManualFeed { get; set; }
        public bool OrderVoucher { get; set; }
        public bool NoValidityEndDate { get; set; }
        public DateTime ValidityStartDate { get; set; }
        public DateTime ValidityEndDate { get; set; }
        public IssuingMediaTypeEnum PreferredIssuingMediaType { get; set; }
    }

    public class ProductOperationIssuingStatusView
    {
        public decimal IssuingQuantity { get; set; }
        public IssuingStatusEnum Status { get; set; }
    }

    public class PaymentOperationView : BaseView
    {
        public string TransactionId { get; set; }
        public string PaymentTypeId { get; set; }
        public decimal AmountInMainCurrency { get; set; }
        public decimal AmountDifferenceInMainCurrency { get; set; }
    }

    public class PaymentTypeView : BaseView
    {
    }

    public class CatalogView : BaseView
    {
    }

    public class PriceCategoryView : BaseView
    {
        public bool Enabled { get; set; }
    }

    public class ProductCategoryView : BaseView
    {
    }

    public class ConsumerCategoryView : BaseView
    {
    }

    public class ValidityCategoryView : BaseView
    {
        public bool IsTimeBased { get; set; }
    }

    public class ProductView : BaseView
    {
        public ProductTypeEnum Type { get; set; }
        public string CatalogId { get; set; }
        public string ProductCategoryId { get; set; }
        public string ConsumerCategoryId { get; set; }
        public string ValidityCategoryId { get; set; }
        public decimal Price { get; set; }
    }

    public class ValidityStartDatePreferenceView
    {
        public bool AutomaticToday { get; set; }
        public bool Deposit { get; set; }
        public DateTime TomorrowHour { get; set; }
    }

    public class B2BCustomerView : BaseView
    {
        public bool MustUseOrderVoucher { get; set; }
    }

    public class B2CCustomerView : BaseView
    {
        public string CardId { get; set; }
        public string FamilyId { get; set; }
        public string B2BCustomerId { get; set; }
    }

    public class FamilyView : BaseView
    {
    }

    public class OrderView : BaseView
    {
        public string State { get; set; }
        public DateTime ProductionDate { get; set; }
        public string B2CCustomerId { get; set; }
        public string B2BCustomerId { get; set; }
    }

    public class OrderPaymentView : BaseView
    {
        public string B2CCustomerId { get; set; }
        public string B2BCustomerId { get; set; }
    }

    public class InvoiceReportView : BaseView
    {
        public InvoiceProductionModeEnum ProductionMode { get; set; }
        public bool AddresseeCapture { get; set; }
        public int CopiesQuantity { get; set; }
        public bool KeycardSerialNumberDisplay { get; set; }
    }

    public class DataCarrierView : BaseView
    {
        public DataCarrierView(string id, string stringRepresentation)
        {
            Id = id;
            StringRepresentation = stringRepresentation;
        }
    }

    public class RecycleDataCarrierValidationView
    {
        public RecycleDataCarrierValidationValueEnum Value { get; set; }
        public string Message { get; set; }
    }

    public class MoneyMovementView
    {
        private MoneyMovementView()
        {
        }

        public MoneyMovementView(string cashDeskId, DateTime timestamp, decimal amount, MoneyMovementTypeEnum type)
        {
            CashDeskId = cashDeskId;
            Timestamp = timestamp;
            Amount = amount;
            Type = type;
        }

        public string CashDeskId { get; set; }
        public DateTime Timestamp { get; set; }
        public decimal Amount { get; set; }
        public MoneyMovementTypeEnum Type { get; set; }
        public string Comment { get; set; }
    }

    /// <summary>An action pad of the server: its panels, each a row of buttons.</summary>
    public class ActionPadView
    {
        public ActionPadPanelView[] Panels { get; set; }
    }

    public class ActionPadPanelView : BaseView
    {
        public ActionInfoView[] Buttons { get; set; }
    }
}
