// Stand-in for the cash desk back end: the configurations of the cash desk's devices and their
// initialisation. A configuration is stored at the cash desk (Local/LocalIni/CashDesk.xml) or for
// all cash desks (the server's element of the same name); the cash desk's own one applies first,
// and an empty one when none is stored.
// A device is reached on its communication channel: "host:port" must accept a TCP connection, any
// other channel is a device path (a serial device, or a file standing in for one) that must exist.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Threading;
using System.Xml.Linq;
using Torvozo.Services;

namespace Torvozo.CashDeskServices
{
    internal static class Settings
    {
        /// <summary>The cash desk's configuration, else the general one, else an empty one of the cash desk.</summary>
        internal static T Get<T>(string name) where T : ConfigurationView, new()
        {
            return Stored<T>(name, SettingsLevelEnum.CashDesk) ?? Stored<T>(name, SettingsLevelEnum.General) ?? new T { Level = SettingsLevelEnum.CashDesk };
        }

        /// <summary>The configuration of the level (an empty one when none is stored).</summary>
        internal static T Get<T>(string name, SettingsLevelEnum level) where T : ConfigurationView, new()
        {
            return Stored<T>(name, level) ?? new T { Level = level };
        }

        private static T Stored<T>(string name, SettingsLevelEnum level) where T : ConfigurationView
        {
            T configuration = Model.View<T>(level == SettingsLevelEnum.CashDesk ? Model.Local(name) : Model.Rows(name).FirstOrDefault());
            if (configuration != null)
                configuration.Level = level;
            return configuration;
        }

        internal static ValidationView Set(string name, ConfigurationView configuration)
        {
            XElement row = Model.Element(name, configuration);
            if (configuration.Level == SettingsLevelEnum.CashDesk)
                Model.SetLocal(name, row);
            else
            {
                foreach (XElement general in Model.Rows(name))
                    general.Remove();
                Model.Insert(row);
            }
            return new ValidationView(true);
        }
    }

    internal static class Devices
    {
        internal static ValidationView Initialize(DeviceConfigurationView configuration, string device)
        {
            string channel = configuration == null ? null : Convert.ToString(configuration.CommunicationChannel);
            if (string.IsNullOrEmpty(channel))
                return new ValidationView(true);
            try
            {
                int colon = channel.LastIndexOf(':');
                if (colon > 0 && !channel.StartsWith("/"))
                    using (TcpClient client = new TcpClient())
                        client.Connect(channel.Substring(0, colon), int.Parse(channel.Substring(colon + 1)));
                else if (!File.Exists(Users.DevicePath(channel)))
                    throw new IOException("no device at " + channel);
                return new ValidationView(true);
            }
            catch (Exception exception)
            {
                return Model.Refused("The " + device + " " + configuration.DeviceId + " does not answer on " + channel + " (" + exception.Message + ").");
            }
        }
    }

    public class IssuingServiceManager
    {
        private static readonly IssuingServiceManager _myInstance = new IssuingServiceManager();
        private readonly Dictionary<string, int> _firmwareProgress = new Dictionary<string, int>();

        public static IssuingServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public IssuingConfigurationView GetIssuingConfiguration()
        {
            return Settings.Get<IssuingConfigurationView>("IssuingConfiguration");
        }

        public IssuingConfigurationView GetIssuingConfiguration(SettingsLevelEnum level)
        {
            return Settings.Get<IssuingConfigurationView>("IssuingConfiguration", level);
        }

        /// <summary>The protocols the coder connects with (IssuingProtocol elements).</summary>
        public ListItemView[] GetConnectionProtocols()
        {
            return Model.Views<ListItemView>("IssuingProtocol");
        }

        private static IssuingConfigurationValidationView Issuing(IssuingConfigurationValidationValueEnum value, string message)
        {
            return new IssuingConfigurationValidationView { Value = value, Message = message };
        }

        /// <summary>The protocol must be one of the coder's; the region and the reader, of the region, the server's, with their passwords.</summary>
        public IssuingConfigurationValidationView ValidateIssuingConfiguration(IssuingConfigurationView configuration)
        {
            if (Model.Row("IssuingProtocol", configuration.ConnectionProtocol) == null)
                return Issuing(IssuingConfigurationValidationValueEnum.WrongConnectionProtocol_1, "Choose the connection protocol of the coder.");
            XElement region = Model.Row("IssuingRegion", configuration.RegionId);
            if (region == null)
                return Issuing(IssuingConfigurationValidationValueEnum.WrongRegionId_2, "The region " + configuration.RegionId + " is unknown.");
            if (Model.Value(region, "Password") != configuration.RegionPassword)
                return Issuing(IssuingConfigurationValidationValueEnum.WrongRegionPassword_4, "The password of the region is wrong.");
            XElement reader = Model.Row("IssuingReader", configuration.ReaderId);
            if (reader == null || Model.Value(reader, "RegionId") != configuration.RegionId)
                return Issuing(IssuingConfigurationValidationValueEnum.WrongReaderId_3, "The region has no reader " + configuration.ReaderId + ".");
            if (Model.Value(reader, "Password") != configuration.ReaderPassword)
                return Issuing(IssuingConfigurationValidationValueEnum.WrongReaderPassword_5, "The password of the reader is wrong.");
            return Issuing(IssuingConfigurationValidationValueEnum.Ok_0, string.Empty);
        }

        /// <summary>Stores the configuration; an invalid one is stored too, and reported.</summary>
        public CashDeskLoadingValidationView SetIssuingConfiguration(IssuingConfigurationView configuration)
        {
            IssuingConfigurationValidationView validation = ValidateIssuingConfiguration(configuration);
            Settings.Set("IssuingConfiguration", configuration);
            return new CashDeskLoadingValidationView { IssuingConfigurationValidation = validation.Value, Message = validation.Message };
        }

        public ValidationView IsIssuingConfigurationModificationAllowed(LoginView login)
        {
            return Users.Right(login.Id, "IssuingConfiguration");
        }

        public ValidationView IsRestartNeededAfterSetIssuingConfiguration()
        {
            return new ValidationView(false);
        }

        public ValidationView GetIssuingRight(LoginView login, ShiftView shift, TransactionView transaction, IssuingFunctionEnum function)
        {
            return Users.Right(login.Id, function.ToString());
        }

        /// <summary>The coder of this cash desk (Coder element of the server), its version as installed here.</summary>
        private static XElement Coder
        {
            get { return Model.Rows("Coder").FirstOrDefault(e => (string)e.Attribute("CashDeskId") == Model.Value(Model.CashDesk, "Id")); }
        }

        private static string CoderVersion
        {
            get { return Model.Value(Model.Local("Coder"), "Version") ?? Model.Value(Coder, "Version"); }
        }

        public IssuingDeviceCapabilityEnum GetIssuingDeviceCapabilities()
        {
            return Coder == null ? IssuingDeviceCapabilityEnum.None : (IssuingDeviceCapabilityEnum)Model.Parse(Model.Value(Coder, "Capabilities") ?? "None", typeof(IssuingDeviceCapabilityEnum));
        }

        public IssuingDeviceInformationView GetIssuingDeviceInformations()
        {
            return Coder == null ? null : new IssuingDeviceInformationView { SerialNumber = Model.Value(Coder, "SerialNumber"), VersionString = CoderVersion };
        }

        private ValidationView Capable(IssuingDeviceCapabilityEnum capability, string done)
        {
            return (GetIssuingDeviceCapabilities() & capability) == capability ? new ValidationView(true, done) : Model.Refused("The coder cannot do this.");
        }

        public ValidationView CleanThermoHead()
        {
            return Capable(IssuingDeviceCapabilityEnum.CodingUnitThermalHeadClean, "The thermal head is cleaned.");
        }

        public ValidationView TestThermoHead()
        {
            return Capable(IssuingDeviceCapabilityEnum.CodingUnitThermalHeadTest, "The thermal head is tested: it works.");
        }

        public ValidationView IsFirmwareUpdateAllowed(LoginView login)
        {
            return Users.Right(login.Id, "FirmwareUpdate");
        }

        /// <summary>The firmware files of CashDesk/Firmware (named Device_Version.ext) whose version the coder does not run.</summary>
        public FirmwareUpdateView[] GetFirmwareUpdates(LoginView login)
        {
            string folder = Path.Combine(Path.Combine(Model.Root, "CashDesk"), "Firmware");
            if (Coder == null || (GetIssuingDeviceCapabilities() & IssuingDeviceCapabilityEnum.CodingUnitUpdate) == 0 || !Directory.Exists(folder))
                return new FirmwareUpdateView[0];
            return Directory.GetFiles(folder).Select(Firmware).Where(f => f.Version != CoderVersion).ToArray();
        }

        private static FirmwareUpdateView Firmware(string file)
        {
            string[] name = Path.GetFileNameWithoutExtension(file).Split('_');
            return new FirmwareUpdateView { Id = file, Filename = file, SubDeviceId = name[0], Version = name.Length > 1 ? name[1] : string.Empty, StringRepresentation = name[0] + " " + (name.Length > 1 ? name[1] : string.Empty) };
        }

        /// <summary>Sends the file to the coder, a tenth at a time; the coder then runs its version.</summary>
        public ValidationView UpdateFirmware(LoginView login, FirmwareUpdateView firmware)
        {
            if (firmware == null || !File.Exists(firmware.Filename))
                return Model.Refused("The firmware file is missing.");
            byte[] content = File.ReadAllBytes(firmware.Filename);
            if (content.Length == 0)
                return Model.Refused("The firmware file is empty.");
            for (int part = 1; part <= 10; part++)
            {
                Thread.Sleep(200);
                lock (_firmwareProgress)
                    _firmwareProgress[firmware.Filename] = part * 10;
            }
            Model.SetLocal("Coder", new XElement("Coder", new XAttribute("Version", Firmware(firmware.Filename).Version)));
            return new ValidationView(true);
        }

        public int GetFirmwareUpdateProgress(LoginView login, FirmwareUpdateView firmware)
        {
            int progress;
            lock (_firmwareProgress)
                _firmwareProgress.TryGetValue(firmware.Filename, out progress);
            return progress;
        }

        public MultilineStringAttributeTypeView GetIssuingVariableText()
        {
            return new MultilineStringAttributeTypeView { Id = "VariableText", StringRepresentation = "Ticket text", DefaultValue = Model.Value(Model.Local("VariableText"), "Text") ?? string.Empty };
        }

        public ValidationView SetIssuingVariableText(MultilineStringAttributeTypeView variableText)
        {
            Model.SetLocal("VariableText", new XElement("VariableText", new XAttribute("Text", Convert.ToString(variableText.DefaultValue))));
            return new ValidationView(true);
        }

        /// <summary>
        /// Without a coder nothing is issued here: every operation is issued when it is sold. The
        /// coder issues the tickets of a transaction once it is paid.
        /// </summary>
        public ProductOperationIssuingStatusView GetProductOperationIssuingStatus(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            XElement row = Model.Row("ProductOperation", productOperation == null ? null : productOperation.Id);
            bool issued = Coder == null || (row != null && Transactions.IsPaid(Model.Value(row, "TransactionId")));
            IssuingStatusEnum status = (IssuingStatusEnum)Model.Parse(Model.Value(row, "IssuingStatus") ?? (issued ? "Issued" : "NotIssued"), typeof(IssuingStatusEnum));
            return new ProductOperationIssuingStatusView { Status = status, IssuingQuantity = status == IssuingStatusEnum.Issued && productOperation != null ? productOperation.Quantity : 0 };
        }
    }

    public class ElectronicPaymentServiceManager
    {
        private static readonly ElectronicPaymentServiceManager _myInstance = new ElectronicPaymentServiceManager();

        public static ElectronicPaymentServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public ValidationView InitPaymentTerminal(LoginView login)
        {
            return Devices.Initialize(PaymentTerminalConfigurationServiceManager.MyInstance.GetPaymentTerminalConfiguration(), "payment terminal");
        }
    }

    public class PaymentTerminalConfigurationServiceManager
    {
        private static readonly PaymentTerminalConfigurationServiceManager _myInstance = new PaymentTerminalConfigurationServiceManager();

        public static PaymentTerminalConfigurationServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public PaymentTerminalConfigurationView GetPaymentTerminalConfiguration() { return Settings.Get<PaymentTerminalConfigurationView>("PaymentTerminalConfiguration"); }
        public PaymentTerminalConfigurationView GetPaymentTerminalConfiguration(SettingsLevelEnum level) { return Settings.Get<PaymentTerminalConfigurationView>("PaymentTerminalConfiguration", level); }
        public ValidationView SetPaymentTerminalConfiguration(PaymentTerminalConfigurationView configuration) { return Settings.Set("PaymentTerminalConfiguration", configuration); }
        public ValidationView IsPaymentTerminalConfigurationModificationAllowed(LoginView login) { return Users.Right(login.Id, "PaymentTerminalConfiguration"); }
    }

    public class FiscalDeviceConfigurationServiceManager
    {
        private static readonly FiscalDeviceConfigurationServiceManager _myInstance = new FiscalDeviceConfigurationServiceManager();

        public static FiscalDeviceConfigurationServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public FiscalDeviceConfigurationView GetFiscalDeviceConfiguration() { return Settings.Get<FiscalDeviceConfigurationView>("FiscalDeviceConfiguration"); }
        public FiscalDeviceConfigurationView GetFiscalDeviceConfiguration(SettingsLevelEnum level) { return Settings.Get<FiscalDeviceConfigurationView>("FiscalDeviceConfiguration", level); }
        public ValidationView SetFiscalDeviceConfiguration(FiscalDeviceConfigurationView configuration) { return Settings.Set("FiscalDeviceConfiguration", configuration); }
        public ValidationView IsFiscalDeviceConfigurationModificationAllowed(LoginView login) { return Users.Right(login.Id, "FiscalDeviceConfiguration"); }
        public ValidationView InitializeFiscalDevice(LoginView login, FiscalDeviceConfigurationView configuration) { return Devices.Initialize(configuration, "fiscal device"); }
    }

    public class CustomerDisplayConfigurationServiceManager
    {
        private static readonly CustomerDisplayConfigurationServiceManager _myInstance = new CustomerDisplayConfigurationServiceManager();

        public static CustomerDisplayConfigurationServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public CustomerDisplayConfigurationView GetCustomerDisplayConfiguration() { return Settings.Get<CustomerDisplayConfigurationView>("CustomerDisplayConfiguration"); }
        public CustomerDisplayConfigurationView GetCustomerDisplayConfiguration(SettingsLevelEnum level) { return Settings.Get<CustomerDisplayConfigurationView>("CustomerDisplayConfiguration", level); }
        public ValidationView SetCustomerDisplayConfiguration(CustomerDisplayConfigurationView configuration) { return Settings.Set("CustomerDisplayConfiguration", configuration); }
        public ValidationView IsCustomerDisplayConfigurationModificationAllowed(LoginView login) { return Users.Right(login.Id, "CustomerDisplayConfiguration"); }
        public ValidationView InitializeCustomerDisplay(LoginView login, CustomerDisplayConfigurationView configuration) { return Devices.Initialize(configuration, "customer display"); }
    }

    public class ReceiptConfigurationServiceManager
    {
        private static readonly ReceiptConfigurationServiceManager _myInstance = new ReceiptConfigurationServiceManager();

        public static ReceiptConfigurationServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public ReceiptConfigurationView GetReceiptConfiguration() { return Settings.Get<ReceiptConfigurationView>("ReceiptConfiguration"); }
        public ReceiptConfigurationView GetReceiptConfiguration(SettingsLevelEnum level) { return Settings.Get<ReceiptConfigurationView>("ReceiptConfiguration", level); }
        public ValidationView SetReceiptConfiguration(ReceiptConfigurationView configuration) { return Settings.Set("ReceiptConfiguration", configuration); }
        public ValidationView IsReceiptConfigurationModificationAllowed(LoginView login) { return Users.Right(login.Id, "ReceiptConfiguration"); }
    }

    public class EMailServiceManager
    {
        private static readonly EMailServiceManager _myInstance = new EMailServiceManager();

        public static EMailServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public EMailConfigurationView GetEMailConfiguration() { return Settings.Get<EMailConfigurationView>("EMailConfiguration"); }
        public EMailConfigurationView GetEMailConfiguration(SettingsLevelEnum level) { return Settings.Get<EMailConfigurationView>("EMailConfiguration", level); }
        public ValidationView SetEMailConfiguration(EMailConfigurationView configuration) { return Settings.Set("EMailConfiguration", configuration); }
        public ValidationView IsEMailConfigurationModificationAllowed(Torvozo.Services.LoginView login) { return Users.Right(login.Id, "EMailConfiguration"); }
    }

    public class CashDrawerServiceManager
    {
        private static readonly CashDrawerServiceManager _myInstance = new CashDrawerServiceManager();

        public static CashDrawerServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public ValidationView GetCashDrawerRight(LoginView login, ShiftView shift, TransactionView transaction, CashDrawerFunctionEnum function)
        {
            return Users.Right(login.Id, "CashDrawer" + function);
        }

        /// <summary>The drawer opens on a pulse sent to its device (the cash desk's CashDrawer channel).</summary>
        public ValidationView OpenCashDrawer(LoginView login, ShiftView shift, TransactionView transaction)
        {
            string channel = Model.Value(Model.CashDesk, "CashDrawer");
            if (string.IsNullOrEmpty(channel) || !File.Exists(Users.DevicePath(channel)))
                return Model.Refused("No cash drawer is connected.");
            File.AppendAllText(Users.DevicePath(channel), "\u001bp\u0000\u0019\u00fa");
            return new ValidationView(true);
        }
    }

    /// <summary>
    /// The cards (data carriers): the desk's card reader is a device stand-in, the file at the
    /// cash desk's CardReader path: a line for each card laid on it, the first one on the reader (a
    /// blank line, a card whose id cannot be read); ejecting a card removes its line. The server's
    /// DataCarrier elements are the cards known (Recycled, Spoilt); the operations issued on a card
    /// (their DataCarrierId) are the products it holds.
    /// </summary>
    public class DataCarrierServiceManager
    {
        private static readonly DataCarrierServiceManager _myInstance = new DataCarrierServiceManager();

        public static DataCarrierServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        private static string Reader
        {
            get { return Users.DevicePath(Model.Value(Model.CashDesk, "CardReader")); }
        }

        private static string[] Cards()
        {
            return File.Exists(Reader) ? File.ReadAllLines(Reader) : new string[0];
        }

        /// <summary>The card on the reader, or null.</summary>
        public DataCarrierView ReadDataCarrier()
        {
            string[] cards = Cards();
            if (cards.Length == 0)
                return null;
            string id = cards[0].Trim();
            return new DataCarrierView(id, Model.Value(Model.Row("DataCarrier", id), "StringRepresentation") ?? id);
        }

        public ValidationView GetDataCarrierRight(LoginView login, ShiftView shift, TransactionView transaction, DataCarrierFunctionEnum function)
        {
            return Users.Right(login.Id, "DataCarrier" + function);
        }

        public void TranslateDataCarrierId(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, string dataCarrierId)
        {
            if (productOperation != null)
                productOperation.DataCarrierId = string.IsNullOrEmpty(dataCarrierId) ? null : dataCarrierId;
        }

        public ValidationView UpdateProductOperationFromDataCarrier(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, DataCarrierView dataCarrier)
        {
            productOperation.DataCarrierId = dataCarrier == null ? null : dataCarrier.Id;
            return new ValidationView(true);
        }

        public ValidationView UpdateTransactionFromDataCarrier(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, DataCarrierView dataCarrier)
        {
            transaction.DataCarrierId = dataCarrier == null ? null : dataCarrier.Id;
            Model.Set(Model.Row("Transaction", transaction.Id), "DataCarrierId", transaction.DataCarrierId);
            return new ValidationView(true);
        }

        /// <summary>The products of the card: a new operation (in no transaction) for each operation issued on it.</summary>
        public ProductOperationView[] GetProductOperationsFromDataCarrier(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, DataCarrierView dataCarrier)
        {
            ProductOperationView[] operations = Model.Views<ProductOperationView>("ProductOperation", e => dataCarrier != null && !string.IsNullOrEmpty(dataCarrier.Id) && (string)e.Attribute("DataCarrierId") == dataCarrier.Id);
            foreach (ProductOperationView operation in operations)
            {
                operation.Id = null;
                operation.TransactionId = null;
                operation.Type = ProductOperationTypeEnum.Sale;
            }
            return operations;
        }

        public bool WarnIfNullProductOperationsOnDataCarrierSelection(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, DataCarrierView dataCarrier)
        {
            return true;
        }

        public ValidationView EjectDataCarrier()
        {
            string[] cards = Cards();
            if (cards.Length == 0)
                return Model.Refused("There is no card on the reader.");
            File.WriteAllLines(Reader, cards.Skip(1).ToArray());
            return new ValidationView(true);
        }

        public ListAttributeTypeView GetRecyclingMedia(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            ListItemView[] media = Model.Views<ListItemView>("RecyclingMedium");
            return new ListAttributeTypeView { Id = "RecyclingMedium", StringRepresentation = "Medium", List = media, DefaultValue = media.FirstOrDefault() };
        }

        public RecycleDataCarrierValidationView ValidateRecycleDataCarrier(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, DataCarrierView dataCarrier)
        {
            XElement card = Model.Row("DataCarrier", dataCarrier == null ? null : dataCarrier.Id);
            if (Model.Flag(card, "Spoilt"))
                return new RecycleDataCarrierValidationView { Value = RecycleDataCarrierValidationValueEnum.SpoiltDataCarrier, Message = "The card is spoilt." };
            if (Model.Flag(card, "Recycled"))
                return new RecycleDataCarrierValidationView { Value = RecycleDataCarrierValidationValueEnum.DataCarrierAlreadyRecycled, Message = "The card is already recycled. Recycle it again?" };
            return new RecycleDataCarrierValidationView { Value = RecycleDataCarrierValidationValueEnum.Valid, Message = string.Empty };
        }

        /// <summary>Erases the card and hands it on (ejects it).</summary>
        public ValidationView RecycleDataCarrier(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, DataCarrierView dataCarrier)
        {
            XElement card = Model.Row("DataCarrier", dataCarrier.Id) ?? Model.Add("DataCarrier");
            Model.Set(card, "Id", dataCarrier.Id);
            Model.Set(card, "Recycled", true);
            return EjectDataCarrier();
        }

        /// <summary>Recycles every card laid on the reader but the spoilt ones (ejected).</summary>
        public ValidationView RecycleDataCarriers(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, AttributeView medium)
        {
            int recycled = 0, total = 0;
            for (DataCarrierView card = ReadDataCarrier(); card != null; card = ReadDataCarrier(), total++)
            {
                if (ValidateRecycleDataCarrier(login, shift, transaction, productOperation, card).Value == RecycleDataCarrierValidationValueEnum.SpoiltDataCarrier)
                    EjectDataCarrier();
                else if (RecycleDataCarrier(login, shift, transaction, productOperation, card).Value)
                    recycled++;
            }
            if (total == 0)
                return Model.Refused("There is no card on the reader.");
            return new ValidationView(true, recycled + " of " + total + " cards recycled.");
        }

        public DataCarrierView StartRecycleDataCarrier(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation, AttributeView medium)
        {
            return ReadDataCarrier();
        }

        public DataCarrierView ContinueRecycleDataCarrier(LoginView login, ShiftView shift, TransactionView transaction, ProductOperationView productOperation)
        {
            return ReadDataCarrier();
        }
    }
}
