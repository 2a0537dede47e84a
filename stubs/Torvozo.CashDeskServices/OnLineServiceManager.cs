// Stand-in for the cash desk back end: the connection of this cash desk to the server. The server
// answers at the address of its Server element (standard and extended configuration); the cash
// desks, their client users and points of sale, the online services, the key-login readers and
// their ports, and the notifications are elements of the server's data.
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Torvozo.Services;

namespace Torvozo.CashDeskServices
{
    public class OnLineServiceManager
    {
        private static readonly OnLineServiceManager _myInstance = new OnLineServiceManager();
        private static readonly Image _available = Light(Color.LimeGreen);
        private bool _restartNeeded;

        public static OnLineServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        private static Image Light(Color color)
        {
            Bitmap light = new Bitmap(16, 16);
            using (Graphics graphics = Graphics.FromImage(light))
            using (Brush brush = new SolidBrush(color))
                graphics.FillEllipse(brush, 2, 2, 12, 12);
            return light;
        }

        private static XElement ServerRow
        {
            get { return Model.Rows("Server").FirstOrDefault() ?? new XElement("Server"); }
        }

        /// <summary>The configuration this cash desk stored; before the first one, an empty standard configuration.</summary>
        public OnLineConfigurationView GetOnLineConfiguration()
        {
            return Model.View<OnLineConfigurationView>(Model.Local("OnLineConfiguration")) ?? new OnLineConfigurationView { UseStandardConfiguration = true, StandardConfigurationTimeoutInSeconds = 30, ExtendedConfigurationTimeoutInSeconds = 30 };
        }

        /// <summary>The services stored with the configuration, else the server's.</summary>
        public OnLineServiceView[] GetOnLineServices(OnLineConfigurationView onLineConfiguration)
        {
            XElement stored = Model.Local("OnLineServices");
            if (stored != null)
                return stored.Elements("OnLineService").Select(Model.View<OnLineServiceView>).ToArray();
            return Model.Views<OnLineServiceView>("OnLineService");
        }

        public string GetClientLabel()
        {
            return "Cash desk";
        }

        public string GetFullAddress(OnLineServiceView onLineService)
        {
            if (onLineService == null)
                return string.Empty;
            return (onLineService.UseSecuredProtocol ? "https" : "http") + "://" + onLineService.Server + ":" + onLineService.PortNumber + "/" + onLineService.ServiceAddress;
        }

        public ListItemView[] GetKeyLoginReaderTypes()
        {
            return Model.Views<ListItemView>("KeyLoginReader");
        }

        public ListItemView[] GetKeyLoginPorts(string readerTypeId)
        {
            return Model.Views<ListItemView>("KeyLoginPort", e => (string)e.Attribute("ReaderId") == readerTypeId);
        }

        public ValidationView IsExtendedConfigurationSpecificationAllowed()
        {
            return new ValidationView(Model.Value(ServerRow, "ExtendedConfigurationAllowed") == "true");
        }

        public ValidationView IsOnLineConfigurationModificationAllowed(LoginView login)
        {
            return Users.Right(login == null ? null : login.Id, "OnLineConfiguration");
        }

        public OnLineServiceValidationView ValidateOnLineService(OnLineServiceView onLineService)
        {
            if (onLineService == null)
                return Service(OnLineServiceValidationValueEnum.Invalid, "No service is given.");
            string name = onLineService.StringRepresentation + ": ";
            if (string.IsNullOrEmpty(onLineService.Server))
                return Service(OnLineServiceValidationValueEnum.InvalidServer, name + "the server is missing.");
            if (onLineService.PortNumber < 1 || onLineService.PortNumber > 65535)
                return Service(OnLineServiceValidationValueEnum.InvalidPortNumber, name + "the port must be between 1 and 65535.");
            if (string.IsNullOrEmpty(onLineService.ServiceAddress))
                return Service(OnLineServiceValidationValueEnum.InvalidServiceAddress, name + "the service address is missing.");
            if (onLineService.TimeoutInSeconds <= 0)
                return Service(OnLineServiceValidationValueEnum.InvalidTimeoutInSeconds, name + "the timeout must be positive.");
            return Service(OnLineServiceValidationValueEnum.Valid, string.Empty);
        }

        private static OnLineServiceValidationView Service(OnLineServiceValidationValueEnum value, string message)
        {
            return new OnLineServiceValidationView { Value = value, Message = message };
        }

        private static OnLineConfigurationValidationView Configuration(OnLineConfigurationValidationValueEnum value, string message)
        {
            return new OnLineConfigurationValidationView { Value = value, Message = message };
        }

        /// <summary>
        /// Checks a configuration: the server must answer at the address given (the address of the
        /// server's data), each service of the configuration used must be complete, the cash desk,
        /// its client user and password and its point of sale must be the server's, and a key
        /// reader used must be known and present.
        /// </summary>
        public OnLineConfigurationValidationView ValidateOnLineConfiguration(OnLineConfigurationView configuration, OnLineServiceView[] onLineServices)
        {
            if (configuration == null)
                return Configuration(OnLineConfigurationValidationValueEnum.Invalid, "The online configuration is missing.");
            XElement server = ServerRow;
            if (!configuration.UseStandardConfiguration && !configuration.UseExtendedConfiguration)
                return Configuration(OnLineConfigurationValidationValueEnum.InvalidUsage, "Use the standard or the extended configuration.");
            if (configuration.UseExtendedConfiguration && !IsExtendedConfigurationSpecificationAllowed().Value)
                return Configuration(OnLineConfigurationValidationValueEnum.InvalidUsageOfExtendedConfiguration, "The extended configuration is not allowed.");
            if (configuration.UseStandardConfiguration)
            {
                if (!string.Equals(configuration.StandardConfigurationServer, Model.Value(server, "Name"), StringComparison.OrdinalIgnoreCase))
                    return Configuration(OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationServer, "No server answers at " + configuration.StandardConfigurationServer + ".");
                if (configuration.StandardConfigurationPortNumber.ToString() != Model.Value(server, "Port"))
                    return Configuration(OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationPortNumber, "The server does not answer on port " + configuration.StandardConfigurationPortNumber + ".");
                if (configuration.StandardConfigurationTimeoutInSeconds <= 0)
                    return Configuration(OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationTimeoutInSeconds, "The timeout must be positive.");
            }
            if (configuration.UseExtendedConfiguration)
            {
                if (!string.Equals(configuration.ExtendedConfigurationServer, Model.Value(server, "ExtendedName"), StringComparison.OrdinalIgnoreCase))
                    return Configuration(OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationServer, "No server answers at " + configuration.ExtendedConfigurationServer + ".");
                if (configuration.ExtendedConfigurationPortNumber.ToString() != Model.Value(server, "ExtendedPort"))
                    return Configuration(OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationPortNumber, "The server does not answer on port " + configuration.ExtendedConfigurationPortNumber + ".");
                if (configuration.ExtendedConfigurationTimeoutInSeconds <= 0)
                    return Configuration(OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationTimeoutInSeconds, "The timeout must be positive.");
            }
            foreach (OnLineServiceView onLineService in onLineServices ?? new OnLineServiceView[0])
            {
                bool extended = onLineService != null && onLineService.Type == OnLineServiceTypeEnum.ExtendedConfiguration;
                if (extended ? !configuration.UseExtendedConfiguration : !configuration.UseStandardConfiguration)
                    continue;
                OnLineServiceValidationView check = ValidateOnLineService(onLineService);
                if (check.Value == OnLineServiceValidationValueEnum.InvalidServiceAddress)
                    return Configuration(extended ? OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationOnLineServiceAddress : OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationOnLineServiceAddress, check.Message);
                if (check.Value != OnLineServiceValidationValueEnum.Valid)
                    return Configuration(extended ? OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationOnLineService : OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationOnLineService, check.Message);
            }
            XElement cashDesk = Model.Rows("CashDesk").FirstOrDefault(e => (string)e.Attribute("ShortName") == configuration.ClientShortName);
            if (cashDesk == null)
                return Configuration(OnLineConfigurationValidationValueEnum.InvalidClientShortName, "The server knows no cash desk " + configuration.ClientShortName + ".");
            if (configuration.ClientUserShortName != Model.Value(cashDesk, "ClientUserShortName"))
                return Configuration(OnLineConfigurationValidationValueEnum.InvalidClientUserShortName, "The client user is not the one of cash desk " + configuration.ClientShortName + ".");
            if (configuration.ClientUserPassword != Model.Value(cashDesk, "ClientUserPassword"))
                return Configuration(OnLineConfigurationValidationValueEnum.InvalidClientUserPassword, "The password of the client user is wrong.");
            if (configuration.PointOfSaleShortName != Model.Value(cashDesk, "PointOfSaleShortName"))
                return Configuration(OnLineConfigurationValidationValueEnum.InvalidPointOfSaleShortName, "Cash desk " + configuration.ClientShortName + " is not at point of sale " + configuration.PointOfSaleShortName + ".");
            if (configuration.UseKeyLogin)
            {
                if (Model.Row("KeyLoginReader", configuration.KeyLoginReaderTypeId) == null)
                    return Configuration(OnLineConfigurationValidationValueEnum.InvalidKeyLoginReaderTypeId, "Choose the key reader.");
                XElement port = Model.Row("KeyLoginPort", configuration.KeyLoginPortId);
                if (port == null || Model.Value(port, "ReaderId") != configuration.KeyLoginReaderTypeId)
                    return Configuration(OnLineConfigurationValidationValueEnum.InvalidKeyLoginPortId, "Choose the port of the key reader.");
                if (!File.Exists(Users.DevicePath(Model.Value(port, "Path"))))
                    return Configuration(OnLineConfigurationValidationValueEnum.KeyLoginReaderIsNotAvailable, "The key reader is not connected on " + port.Attribute("StringRepresentation").Value + ".");
            }
            return Configuration(OnLineConfigurationValidationValueEnum.Valid, string.Empty);
        }

        /// <summary>
        /// Stores the configuration and its services. A restart is needed when the connection to
        /// the server (addresses, ports, protocols, services) differs from the one stored before.
        /// </summary>
        public CashDeskLoadingValidationView SetOnLineConfiguration(OnLineConfigurationView configuration, OnLineServiceView[] onLineServices)
        {
            OnLineConfigurationValidationView validation = ValidateOnLineConfiguration(configuration, onLineServices);
            bool stored = Model.Local("OnLineConfiguration") != null;
            OnLineConfigurationView previous = GetOnLineConfiguration();
            string previousConnection = Connection(previous, GetOnLineServices(previous));
            Model.SetLocal("OnLineConfiguration", Model.Element("OnLineConfiguration", configuration));
            Model.SetLocal("OnLineServices", new XElement("OnLineServices", (onLineServices ?? new OnLineServiceView[0]).Select(s => Model.Element("OnLineService", s))));
            _restartNeeded = stored && previousConnection != Connection(configuration, onLineServices);
            return new CashDeskLoadingValidationView { OnLineConfigurationValidation = validation.Value, Message = validation.Message };
        }

        private static string Connection(OnLineConfigurationView configuration, OnLineServiceView[] onLineServices)
        {
            object[] connection = { configuration.UseStandardConfiguration, configuration.StandardConfigurationServer, configuration.StandardConfigurationPortNumber, configuration.StandardConfigurationUseSecuredProtocol,
                configuration.UseExtendedConfiguration, configuration.ExtendedConfigurationServer, configuration.ExtendedConfigurationPortNumber, configuration.ExtendedConfigurationUseSecuredProtocol };
            return string.Join("|", connection.Concat((onLineServices ?? new OnLineServiceView[0]).Select(s => (object)(s.Server + ":" + s.PortNumber + "/" + s.ServiceAddress + s.UseSecuredProtocol))).Select(Convert.ToString).ToArray());
        }

        public ValidationView IsRestartNeededAfterSetOnLineConfiguration()
        {
            return _restartNeeded ? new ValidationView(true, "The connection to the server has changed: the application must restart.") : new ValidationView(false);
        }

        /// <summary>The services of the configuration: the server answers them all.</summary>
        public OnLineServiceShortView[] GetServers(LoginView login)
        {
            return GetOnLineServices(GetOnLineConfiguration()).Select(s => new OnLineServiceShortView { Id = s.Id, StringRepresentation = s.StringRepresentation, AvailabilityImage = _available, AvailabilityString = s.StringRepresentation + ": available" }).ToArray();
        }

        public OnLineServiceShortView[] GetCounters(LoginView login)
        {
            return new OnLineServiceShortView[0];
        }

        public ValidationView ReconnectServerOffLine()
        {
            return new ValidationView(true);
        }

        /// <summary>The notifications published since; one without a date is published when first asked for.</summary>
        public ServerNotificationView[] GetServerNotifications(DateTime since)
        {
            foreach (XElement notification in Model.Rows("ServerNotification").Where(e => e.Attribute("Published") == null))
                Model.Set(notification, "Published", DateTime.Now);
            return Model.Views<ServerNotificationView>("ServerNotification", e => (DateTime)Model.Parse((string)e.Attribute("Published"), typeof(DateTime)) > since);
        }
    }
}
