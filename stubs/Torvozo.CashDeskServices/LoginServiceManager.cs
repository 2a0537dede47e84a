// Stand-in for the cash desk back end: users, logins and their rights. A user (User element) logs
// in with its short name and password; its Rights list names the functions it may use. The key
// reader is a device stand-in: the file at its port's path holds the key of the key inserted.
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Torvozo.Services;

namespace Torvozo.CashDeskServices
{
    internal static class Users
    {
        /// <summary>The user of a login (its Id is the user's short name).</summary>
        internal static XElement Find(string loginId)
        {
            return string.IsNullOrEmpty(loginId) ? null : Model.Rows("User").FirstOrDefault(e => (string)e.Attribute("ShortName") == loginId);
        }

        internal static ValidationView Right(string loginId, string right)
        {
            XElement user = Find(loginId);
            if (user != null && (Model.Value(user, "Rights") ?? string.Empty).Split(',').Contains(right))
                return new ValidationView(true);
            return Model.Refused((user == null ? "This login" : Model.Value(user, "StringRepresentation")) + " may not use " + right + ".");
        }

        internal static string DevicePath(string path)
        {
            return Path.Combine(Model.Root, path ?? string.Empty);
        }

        /// <summary>The login of a user, filled from its user.</summary>
        internal static LoginView Login(XElement user, string password)
        {
            LoginView login = new LoginView();
            Fill(login, user);
            login.SaleProfilePassword = password;
            return login;
        }

        /// <summary>Fills the login from its user; a supervisor login stays one.</summary>
        internal static void Fill(LoginView login, XElement user)
        {
            login.Id = Model.Value(user, "ShortName");
            login.UserId = Model.Value(user, "Id");
            login.StringRepresentation = Model.Value(user, "StringRepresentation");
            login.CompanyId = Model.Value(user, "CompanyId");
            login.CultureId = Model.Value(user, "CultureId");
            login.SaleProfileId = Model.Value(user, "SaleProfileId");
            if (login.LoginMode != LoginModeEnum.Supervisor)
                login.LoginMode = (LoginModeEnum)Model.Parse(Model.Value(user, "LoginMode") ?? "Normal", typeof(LoginModeEnum));
        }
    }

    public class LoginServiceManager
    {
        private static readonly LoginServiceManager _myInstance = new LoginServiceManager();
        private bool _autoLogonChanged;

        public static LoginServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        /// <summary>Reads the server's data.</summary>
        public ValidationView PreloadCashDeskBeforeLogin()
        {
            try
            {
                return new ValidationView(Model.Server != null);
            }
            catch (Exception exception)
            {
                return Model.Refused("The data of the server cannot be read: " + exception.Message);
            }
        }

        /// <summary>The cash desk of the online configuration must be known to the server.</summary>
        public CashDeskLoadingValidationView PreloadCashDeskAfterLogin(LoginView login)
        {
            if (Model.CashDesk == null)
                return new CashDeskLoadingValidationView { OnLineConfigurationValidation = OnLineConfigurationValidationValueEnum.InvalidClientShortName, Message = "The server knows no cash desk of this configuration." };
            return new CashDeskLoadingValidationView();
        }

        public void LoadCashDeskAfterOnShown(LoginView login)
        {
            // Everything the cash desk needs is loaded with the server's data.
        }

        /// <summary>The login stored for automatic logon (AutoLogon: the login and its password), or null.</summary>
        public LoginView GetAutoLogon()
        {
            XElement autoLogon = Model.Local("AutoLogon");
            XElement user = Users.Find(Model.Value(autoLogon, "Id"));
            return user == null ? null : Users.Login(user, Model.Value(autoLogon, "SaleProfilePassword"));
        }

        /// <summary>Stores the login for automatic logon (null: none); it applies from the next start.</summary>
        public ValidationView SetAutologon(LoginView login)
        {
            XElement autoLogon = login == null ? null : new XElement("AutoLogon", new XAttribute("Id", login.Id), new XAttribute("SaleProfilePassword", login.SaleProfilePassword ?? string.Empty));
            _autoLogonChanged |= !XNode.DeepEquals(autoLogon, Model.Local("AutoLogon"));
            Model.SetLocal("AutoLogon", autoLogon);
            return new ValidationView(true);
        }

        /// <summary>A restart applies an automatic logon that was changed.</summary>
        public ValidationView IsRestartNeededAfterSetAutologon()
        {
            return new ValidationView(_autoLogonChanged);
        }

        private static string KeyReaderPath
        {
            get
            {
                XElement port = Model.Row("KeyLoginPort", Model.Value(Model.Local("OnLineConfiguration"), "KeyLoginPortId"));
                return port == null ? null : Users.DevicePath(Model.Value(port, "Path"));
            }
        }

        private static XElement KeyUser
        {
            get
            {
                string key = File.ReadAllText(KeyReaderPath).Trim();
                return Model.Rows("User").FirstOrDefault(e => (string)e.Attribute("KeyId") == key);
            }
        }

        /// <summary>Reads the key in the reader: it must be the key of a user.</summary>
        public ValidationView RetrieveKeyLoginParameters()
        {
            if (KeyReaderPath == null || !File.Exists(KeyReaderPath))
                return Model.Refused("The key reader is not connected.");
            if (File.ReadAllText(KeyReaderPath).Trim().Length == 0)
                return Model.Refused("Insert your key into the reader.");
            if (KeyUser == null)
                return Model.Refused("This key belongs to no user.");
            return new ValidationView(true);
        }

        /// <summary>The login of the key's user: the key stands for its password.</summary>
        public LoginView GetKeyLogin()
        {
            XElement user = KeyUser;
            return user == null ? null : Users.Login(user, Model.Value(user, "Password"));
        }

        /// <summary>Checks the user and its password; a valid login is filled from its user.</summary>
        public LoginValidationView ValidateLogin(LoginView login)
        {
            XElement user = Users.Find(login == null ? null : login.Id);
            if (user == null)
                return new LoginValidationView { Value = LoginValidationValueEnum.WrongOnLineCashUser_1, Message = "This user is unknown." };
            if (login.SaleProfilePassword != Model.Value(user, "Password"))
                return new LoginValidationView { Value = LoginValidationValueEnum.WrongOnLineCashPassword_4, Message = "The password is wrong." };
            Users.Fill(login, user);
            return new LoginValidationView { Value = LoginValidationValueEnum.Ok_0, Message = string.Empty };
        }

        public CashDeskLoadingValidationView SetLogin(LoginView login)
        {
            LoginValidationView validation = ValidateLogin(login);
            return new CashDeskLoadingValidationView { LoginValidation = validation.Value, Message = validation.Message };
        }

        public CultureView GetCulture(LoginView login, string cultureId)
        {
            return Model.View<CultureView>(Model.Row("Culture", cultureId));
        }

        public CompanyView GetCompany(LoginView login, string companyId)
        {
            return Model.View<CompanyView>(Model.Row("Company", companyId));
        }

        public SaleProfileView GetSaleProfile(LoginView login, string saleProfileId)
        {
            return Model.View<SaleProfileView>(Model.Row("SaleProfile", saleProfileId));
        }

        public UserView GetUser(LoginView login, string userId)
        {
            return Model.View<UserView>(Model.Row("User", userId));
        }

        public ShortView GetCashDesk(LoginView login)
        {
            return Model.View<ShortView>(Model.CashDesk);
        }

        /// <summary>The name of the season of today.</summary>
        public string GetSeasonName(LoginView login)
        {
            XElement season = Model.Rows("Season").FirstOrDefault(e => (DateTime)Model.Parse((string)e.Attribute("From"), typeof(DateTime)) <= DateTime.Today && DateTime.Today <= (DateTime)Model.Parse((string)e.Attribute("To"), typeof(DateTime)));
            return Model.Value(season, "StringRepresentation") ?? string.Empty;
        }

        public ValidationView GetLoginRight(LoginView login, LoginFunctionEnum function)
        {
            return Users.Right(login == null ? null : login.Id, function.ToString());
        }

        /// <summary>Lock: the cash desk is locked by this login until it is set again with false.</summary>
        public ValidationView SetLoginRight(LoginView login, LoginFunctionEnum function, bool value)
        {
            XElement user = Users.Find(login == null ? null : login.Id);
            if (user == null)
                return Model.Refused("This login is unknown.");
            Model.Set(user, function.ToString(), value);
            return new ValidationView(true);
        }
    }

    public class LogoutServiceManager
    {
        private static readonly LogoutServiceManager _myInstance = new LogoutServiceManager();

        public static LogoutServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        /// <summary>The cashier may leave when the transaction holds no operation not paid.</summary>
        public ValidationView ValidateLogout(LoginView login, ShiftView shift, TransactionView transaction)
        {
            if (transaction != null && Model.Rows("ProductOperation").Any(e => (string)e.Attribute("TransactionId") == transaction.Id) && !Transactions.IsPaid(transaction.Id))
                return Model.Refused("The transaction must be paid or cancelled first.");
            return new ValidationView(true);
        }
    }

    public class TouchScreenServiceManager
    {
        private static readonly TouchScreenServiceManager _myInstance = new TouchScreenServiceManager();

        public static TouchScreenServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        /// <summary>The cash desk's TouchScreen setting.</summary>
        public ValidationView GetTouchScreenRight()
        {
            return new ValidationView(Model.Value(Model.CashDesk, "TouchScreen") == "true");
        }
    }

    public class PreferencesServiceManager
    {
        private static readonly PreferencesServiceManager _myInstance = new PreferencesServiceManager();

        public static PreferencesServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public PreferencesView GetPreferences()
        {
            return Model.View<PreferencesView>(Model.Local("Preferences") ?? Model.Rows("Preferences").FirstOrDefault());
        }

        public ValidationView IsPreferencesModificationAllowed(LoginView login)
        {
            return Users.Right(login == null ? null : login.Id, "Preferences");
        }

        public ValidationView SetPreferences(PreferencesView preferences)
        {
            Model.SetLocal("Preferences", Model.Element("Preferences", preferences));
            return new ValidationView(true);
        }
    }

    public class TraceServiceManager
    {
        private static readonly TraceServiceManager _myInstance = new TraceServiceManager();

        public static TraceServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        public TraceConfigurationView GetTraceConfiguration()
        {
            return new TraceConfigurationView { TraceLevel = Model.Value(Model.Local("Trace"), "TraceLevel") };
        }

        public ValidationView IsTraceConfigurationModificationAllowed(LoginView login)
        {
            return Users.Right(login == null ? null : login.Id, "Tracing");
        }

        public ValidationView SetTraceConfiguration(TraceConfigurationView configuration)
        {
            Model.SetLocal("Trace", new XElement("Trace", new XAttribute("TraceLevel", Convert.ToString(configuration.TraceLevel))));
            return new ValidationView(true);
        }
    }
}
