using System;
using System.Drawing;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using Torvozo.CashDeskServices;
using TorvoZo.Windows.Forms;

namespace Torvozo.CashDeskPresentationLayer
{
    /// <summary>A line of the cash desk window: its text, font and colour.</summary>
    public class CustomText
    {
        public CustomText(Font font, string text, Color color)
        {
            Font = font;
            Text = text;
            Color = color;
        }

        public Font Font { get; private set; }
        public string Text { get; set; }
        public Color Color { get; set; }
    }

    /// <summary>A status item: a server (identifier), its image and its state.</summary>
    public class Information
    {
        public Information(string identifier, Image image, string value) : this(identifier, image, identifier, value)
        {
        }

        public Information(string identifier, Image image, string name, string value)
        {
            Identifier = identifier;
            Image = image;
            Name = name;
            Value = value;
        }

        public string Identifier { get; private set; }
        public Image Image { get; private set; }
        public string Name { get; private set; }
        public string Value { get; private set; }

        public override string ToString()
        {
            return Value;
        }
    }

    /// <summary>A row of the transaction list: a sale, refund, cancellation or payment line.</summary>
    public class Operation
    {
        public Operation(string identifier, string transactionIdentifier, OperationTypeEnum type, string text, string amountText, object tag)
        {
            Identifier = identifier;
            TransactionIdentifier = transactionIdentifier;
            Type = type;
            Text = text;
            AmountText = amountText;
            Tag = tag;
        }

        public string Identifier { get; private set; }
        public string TransactionIdentifier { get; private set; }
        public OperationTypeEnum Type { get; private set; }
        public string Text { get; private set; }
        public string AmountText { get; private set; }
        public object Tag { get; private set; }

        public override string ToString()
        {
            return Text + "    " + AmountText;
        }
    }

    /// <summary>A service of the online configuration as the window edits it.</summary>
    public class OnLineService
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Server { get; set; }
        public int PortNumber { get; set; }
        public bool UseSecuredProtocol { get; set; }
        public string ServiceAddress { get; set; }
        public int TimeoutInSeconds { get; set; }
    }

    /// <summary>A shift to choose: its identifier, accounting date and text.</summary>
    public class ShiftItem
    {
        public ShiftItem(string identifier, DateTime accountingDate, string text)
        {
            Identifier = identifier;
            AccountingDate = accountingDate;
            Text = text;
        }

        public string Identifier { get; private set; }
        public DateTime AccountingDate { get; private set; }
        public string Text { get; private set; }

        public override string ToString()
        {
            return Text;
        }
    }

    /// <summary>A request to show a file choice; the window writes the file and the result back.</summary>
    public class OpenFileDialogEventArgs : EventArgs
    {
        public string FileName { get; set; }
        public string Filter { get; set; }
        public DialogResult DialogResult { get; set; }
    }

    /// <summary>A request to run a task while its waiting window is shown.</summary>
    public class WaitingFormEventArgs : EventArgs
    {
        public WaitingFormEventArgs(AbortableTask task, AbortableTask.Worker worker) : this(task, worker, 0, false, true)
        {
        }

        public WaitingFormEventArgs(AbortableTask task, AbortableTask.Worker worker, int timeoutInSeconds, bool showProgress, bool abortable)
        {
            Task = task;
            Worker = worker;
            TimeoutInSeconds = timeoutInSeconds;
            ShowProgress = showProgress;
            Abortable = abortable;
        }

        public AbortableTask Task { get; private set; }
        public AbortableTask.Worker Worker { get; private set; }
        public int TimeoutInSeconds { get; private set; }
        public bool ShowProgress { get; private set; }
        public bool Abortable { get; private set; }
        public bool CancelledByUser { get; set; }

        /// <summary>Runs the task as requested.</summary>
        public void Run()
        {
            Task.DoAbortableWork(Worker, TimeoutInSeconds, ShowProgress, Abortable);
            CancelledByUser = Task.CancelledByUser;
        }
    }

    /// <summary>A request to show the content of a card: the card window's manager, its owner, the medium read.</summary>
    public class DataCarrierViewWindowEventArgs : EventArgs
    {
        public DataCarrierViewWindowEventArgs(object manager, object owner, DataCarrierLoadingMediumEnum medium)
        {
            Manager = manager;
            Owner = owner;
            Medium = medium;
        }

        public object Manager { get; private set; }
        public object Owner { get; private set; }
        public DataCarrierLoadingMediumEnum Medium { get; private set; }
    }

    /// <summary>The model of values to enter (attributes of an operation, an addressee, a text).</summary>
    public interface IAdditionalDataWindowManager : ISecondaryWindowManager
    {
        /// <summary>The caption of each value asked.</summary>
        string[] Prompts { get; }

        /// <summary>The values, one a prompt.</summary>
        string[] Values { get; set; }

        bool CancelEnabled { get; }

        /// <summary>Checks and keeps the values entered; false keeps the window open.</summary>
        bool FinishProcess(bool showWindow);
    }

    /// <summary>The model of the choice of a date, or of a time of day, within limits.</summary>
    public interface IDateTimeWindowManager : ISecondaryWindowManager
    {
        bool TimeOnly { get; }
        DateTime MinValue { get; }
        DateTime MaxValue { get; }
        DateTime SelectedDateTime { get; set; }
    }

    /// <summary>
    /// The model of the payment of a transaction: the amount due, the payments made, a payment
    /// type and an amount to pay with it.
    /// </summary>
    public interface IPaymentsWindowManager : ISecondaryWindowManager
    {
        string AmountDue { get; }
        string[] Payments { get; }
        OneToOneRelationStruct[] PaymentTypes { get; }
        OneToOneRelationStruct PaymentType { get; set; }
        decimal Amount { get; set; }

        /// <summary>Pays the amount with the payment type; true once the transaction is paid.</summary>
        bool AddPayment();
    }

    public enum Controls4IssuingConfigurationWindowEnum { ConnectionProtocol, RegionId, RegionPassword, ReaderId, ReaderPassword }

    public enum Controls4LoginWindowEnum { Key, KeyConf, Pswd, Badge, Barcode }

    public enum Controls4OnLineConfigurationWindowEnum
    {
        OnlineDeviceSetting, ReportPassword, ReportSocketNumber, ReportTimeOut, ReportUrlString, ReportUserName, ReportWebMethod,
        ReportOnlineDeviceSetting, LogOnOnlineDeviceSetting, GetNumSerieWebServiceDomain, WebServiceDomain, GetNumSerieWebMethod,
        CredentialFilename, LogOnUserName, LogOnWebServiceDomain, LogOnProtocol,
    }

    [Flags]
    public enum EnabledActions4CashDeskWindowEnum
    {
        None = 0,
        EnableButtonValidate = 1,
        EnableButtonDelete = 2,
        EnableButtonClose = 4,
        EnableButtonSwitchOperationType = 8,
        EnableButtonAddPaymentMode = 16,
    }

    public enum LightsModeEnum { Sale, OrderVoucher, OrderCustomization }

    public enum MoneyMovementTypeEnum { Deposit, Paid, OpeningFloat, ClosingFloat }

    public enum OnLineConfigurationValidityEnum
    {
        Valid, Invalid, InvalidUsageOfExtendedConfiguration,
        InvalidStandardConfigurationServer, InvalidStandardConfigurationPortNumber, InvalidStandardConfigurationTimeoutInSeconds,
        InvalidStandardConfigurationOnLineService, InvalidStandardConfigurationOnLineServiceAddress,
        InvalidExtendedConfigurationServer, InvalidExtendedConfigurationPortNumber, InvalidExtendedConfigurationTimeoutInSeconds,
        InvalidExtendedConfigurationOnLineService, InvalidExtendedConfigurationOnLineServiceAddress,
        InvalidClientShortName, InvalidClientUserShortName, InvalidClientUserPassword, InvalidPointOfSaleShortName,
        InvalidKeyLoginReaderTypeId, InvalidKeyLoginPortId, KeyLoginReaderIsNotAvailable,
    }

    public enum OnLineServiceValidityEnum { Valid, Invalid, InvalidServer, InvalidPortNumber, InvalidServiceAddress, InvalidTimeoutInSeconds }
}
