// Stand-in for the cash desk back end: its enumerations. Two spellings of one meaning share one
// value.
using System;

namespace Torvozo.CashDeskServices
{
    public enum ActionPadRoleEnum { General, Favorite }

    public enum B2BCustomerFunctionEnum { Add, FindOnly, Mandatory, NewB2BCustomer, Read, Select }

    public enum CashDrawerFunctionEnum { Add }

    public enum DataCarrierFunctionEnum { Print }

    public enum DataCarrierLoadingMediumEnum { Desk, Keycard, Swatch, Barcode }

    public enum DateTimeTypeEnum { DateAndTime, TimeOnly }

    public enum InvoiceProductionModeEnum { AutomaticAfterTransaction, AutomaticAfterIssuing, Prompt, Automatic, OnDemand, Server, Local }

    /// <summary>The numeric suffix is the value.</summary>
    public enum IssuingConfigurationValidationValueEnum { Ok_0, WrongConnectionProtocol_1, WrongRegionId_2, WrongReaderId_3, WrongRegionPassword_4, WrongReaderPassword_5 }

    [Flags]
    public enum IssuingDeviceCapabilityEnum { None = 0, CodingUnitThermalHeadClean = 1, CodingUnitThermalHeadTest = 2, CodingUnitUpdate = 4 }

    public enum IssuingFunctionEnum { Add, StartIssueProduct }

    /// <summary>Chip is the key card (Keycard), Transponder the swatch.</summary>
    public enum IssuingMediaTypeEnum { None, Unknown, All, Keycard, Chip = Keycard, Swatch, Transponder = Swatch, Barcode, TicketMedium, CardReference, PaperReference }

    public enum IssuingStatusEnum { NotIssued, Pending, Paused, Issued }

    public enum LoginFunctionEnum { Add, CancelTransaction, IsPauseCashierAllowed, Lock, ShowPriceCategoryPrices }

    public enum LoginModeEnum { Normal, Cashier = Normal, Adjustment, SemiPayment, Supervisor, AutoLogon, ActionPad, CollectKeycards, OrderCustomization, SelfService, Service, H }

    /// <summary>The numeric suffix is the value; Valid is Ok_0.</summary>
    public enum LoginValidationValueEnum { Ok_0, Valid = Ok_0, WrongOnLineCashUser_1, WrongOnLineCashMifareBadgeCode_2, WrongOnLineCashKeyConf_3, WrongOnLineCashPassword_4, WrongOnLineCashBarcode_5 }

    public enum MoneyActionEnum { Take, TakeWithInitialStorage, TakeWithVoidStorage, Unload, UnloadWithCountedQuantities, UnloadWithVoidStorage }

    public enum MoneyMovementTypeEnum { Deposit, Paid, OpeningFloat, ClosingFloat }

    /// <summary>
    /// The result of the online configuration check, under the start-up's names (numeric suffix =
    /// value, the field it puts the focus on) and the configuration window's. Valid is Ok_0; a
    /// window name that stands for the same field as a start-up name has its value.
    /// </summary>
    public enum OnLineConfigurationValidationValueEnum
    {
        Ok_0, Warning_1, WrongOnLineLogOnWebServiceDomain_2, WrongOnLineNumSerieWebServiceDomain_3, WrongOnLineLogOnAddress_4,
        WrongOnLineLogOnProtocol_5, WrongOnLineNumSerieWebMethod_6, WrongOnLineTimeSerieWebServiceDomain_7,
        WrongKeyLoginOnLineLogOnCredentialFilename_8, WrongOnLineReportUrl_9, WrongOnLineReportTimeOut_10,
        WrongOnLineLogOnUserName_11, WrongOnLineReportWebMethod_12, WrongOnLineReportUserName_13, WrongOnLineReportAddress_14,
        WrongOnLineReportSocketNumber_15, WrongOnLineReportPassword_16, WrongOnLineTimeSerieAddress_17,
        Valid = Ok_0,
        InvalidUsage = WrongOnLineLogOnProtocol_5,
        InvalidStandardConfigurationServer = WrongOnLineReportAddress_14,
        InvalidStandardConfigurationPortNumber = WrongOnLineReportSocketNumber_15,
        InvalidStandardConfigurationTimeoutInSeconds = WrongOnLineReportTimeOut_10,
        InvalidStandardConfigurationOnLineService = WrongOnLineReportWebMethod_12,
        InvalidStandardConfigurationOnLineServiceAddress = WrongOnLineReportUrl_9,
        InvalidExtendedConfigurationServer = WrongOnLineTimeSerieAddress_17,
        InvalidClientShortName = WrongOnLineLogOnWebServiceDomain_2,
        InvalidClientUserShortName = WrongOnLineLogOnUserName_11,
        InvalidClientUserPassword = WrongOnLineReportPassword_16,
        InvalidPointOfSaleShortName = WrongOnLineLogOnAddress_4,
        InvalidKeyLoginPortId = WrongKeyLoginOnLineLogOnCredentialFilename_8,
        Invalid = 18, InvalidExtendedConfigurationPortNumber, InvalidExtendedConfigurationTimeoutInSeconds,
        InvalidExtendedConfigurationOnLineService, InvalidExtendedConfigurationOnLineServiceAddress,
        InvalidUsageOfExtendedConfiguration, InvalidKeyLoginReaderTypeId, KeyLoginReaderIsNotAvailable,
    }

    public enum OnLineServiceTypeEnum { StandardConfiguration, ExtendedConfiguration }

    public enum OnLineServiceValidationValueEnum { Valid, Invalid, InvalidServer, InvalidPortNumber, InvalidServiceAddress, InvalidTimeoutInSeconds }

    /// <summary>SaleOperation is ProductSelling, RefundOperation ProductReturning.</summary>
    public enum OperationTypeEnum { ProductSelling, SaleOperation = ProductSelling, ProductReturning, RefundOperation = ProductReturning, Cancel, CashCurrency }

    public enum ProductCancellationModeEnum { Cancel, CancelProduct = Cancel }

    public enum ProductFunctionEnum { Deposit, Overbook }

    public enum ProductOperationDeletionModeEnum { Deletion, Realtime, Asynchronous }

    public enum ProductOperationTypeEnum { Sale, Sales = Sale, Refund }

    public enum ProductTypeEnum { Ticket, TopUp, OtherProduct }

    public enum ProductTypeFilterEnum { None, All, Additionals, Bundle, ClimCards, CustomItem, ResourceReservations, Services, SkiPasses, TaxableValueItem, UnmeasuredPriceProducts }

    public enum RecycleDataCarrierValidationValueEnum { Valid, DataCarrierAlreadyRecycled, SpoiltDataCarrier }

    public enum ReportTypeEnum { DailyAction, Operation, Shifts, Transactions, ShiftReport, OrderReport, ClimReport, Get }

    public enum SettingsLevelEnum { General, CashDesk }

    public enum SeverityTypeEnum { Information, Error, Fatal }

    public enum ShiftFunctionEnum { AllowToDefineShiftAccountingDateAtShiftClosingTime, CancelOrder, PrintData, ReadOrder, ReadTransaction }

    public enum TransactionCancellationModeEnum { Default, NegativeSales, CancelProductAndPayment, CancelProductAndPaymentWithNegativeSales }

    public enum TransactionFunctionEnum { Discount, PaymentModeAdd, ProductOperationDeletion, WithoutSaleCreate }
}
