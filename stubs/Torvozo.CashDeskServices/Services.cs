// Stand-in for the service side of Torvozo.Services: the views every service answers with, the
// action pad's actions, and the application's own service (name, icons, software update, rights).
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Torvozo.CashDeskServices;

namespace Torvozo.Services
{
    public class BaseView
    {
        public string Id { get; set; }
        public string StringRepresentation { get; set; }

        public override string ToString()
        {
            return StringRepresentation;
        }
    }

    /// <summary>The answer of a check: Value true = OK, Message for the user.</summary>
    public class ValidationView
    {
        public ValidationView(bool value) : this(value, string.Empty)
        {
        }

        public ValidationView(bool value, string message)
        {
            Value = value;
            Message = message;
        }

        public bool Value { get; set; }
        public string Message { get; set; }
        public object DetailType { get; set; }
        public object Details { get; set; }
    }

    /// <summary>The login as the services of every application know it.</summary>
    public class LoginView : BaseView
    {
    }

    public class ShortView : BaseView
    {
        public string ShortName { get; set; }
    }

    public class UserView : BaseView
    {
    }

    public class CultureView : BaseView
    {
        public string IetfLanguageTag { get; set; }
    }

    public class ListItemView : BaseView
    {
        private ListItemView()
        {
        }

        public ListItemView(string id, string stringRepresentation)
        {
            Id = id;
            StringRepresentation = stringRepresentation;
        }
    }

    public class AttributeTypeView : BaseView
    {
        public object DefaultValue { get; set; }
        public AttributeValueRestrictionsEnum AttributeValueRestrictions { get; set; }
    }

    public class AttributeView : BaseView
    {
        public AttributeView()
        {
        }

        public AttributeView(string id, string stringRepresentation, string attributeTypeId, object value, int index)
        {
            Id = id;
            StringRepresentation = stringRepresentation;
            AttributeTypeId = attributeTypeId;
            Value = value;
            Index = index;
        }

        public string AttributeTypeId { get; set; }
        public object Value { get; set; }
        public int Index { get; set; }
    }

    public class DateAttributeTypeView : AttributeTypeView
    {
        public DateAttributeTypeEnum DateType { get; set; }
        public DateTime MinValue { get; set; }
        public DateTime MaxValue { get; set; }
    }

    public class ListAttributeTypeView : AttributeTypeView
    {
        public ListItemView[] List { get; set; }
        public bool MultiSelectionAuthorized { get; set; }
        public object ValueOutsideList { get; set; }
        public bool ValueOutsideListAuthorized { get; set; }
    }

    public class MultilineStringAttributeTypeView : AttributeTypeView
    {
    }

    public class NumericAttributeTypeView : AttributeTypeView
    {
        public decimal MinValue { get; set; }
        public decimal MaxValue { get; set; }
    }

    public class StringAttributeTypeView : AttributeTypeView
    {
        public StringAttributeTypeView(string id, string stringRepresentation, object defaultValue, AttributeValueRestrictionsEnum attributeValueRestrictions, int minLength, int maxLength, CharacterCasingEnum characterCasing)
        {
            Id = id;
            StringRepresentation = stringRepresentation;
            DefaultValue = defaultValue;
            AttributeValueRestrictions = attributeValueRestrictions;
            MinLength = minLength;
            MaxLength = maxLength;
            CharacterCasing = characterCasing;
        }

        public int MinLength { get; set; }
        public int MaxLength { get; set; }
        public CharacterCasingEnum CharacterCasing { get; set; }
    }

    /// <summary>One button of an action pad: its action, caption and arguments.</summary>
    public class ActionInfoView
    {
        public ActionInfoView()
        {
        }

        public ActionInfoView(string id, string text, ActionPadActionEnum action)
        {
            Id = id;
            Text = text;
            Action = action;
        }

        public string Id { get; set; }
        public string Text { get; set; }
        public ActionPadActionEnum Action { get; set; }
        public string[] ReferenceIds { get; set; }

        /// <summary>A second press of the button blocks the mode it chose (a toggle's third state).</summary>
        public bool UsesBlocked { get; set; }
    }

    public enum ApplicationFunctionEnum { EmptyListOfData }

    public enum AttributeEditionModeEnum { AllAttributes }

    /// <summary>None: no value can be given; NoRestrictions: any value.</summary>
    public enum AttributeValueRestrictionsEnum { None, NoRestrictions, MultiChoice, ReadOnly }

    public enum CharacterCasingEnum { Undefined }

    /// <summary>Two spellings of the date and time parts: Date = DateOnly, BeginningTime = date and time.</summary>
    public enum DateAttributeTypeEnum { None, Date, DateOnly = Date, BeginningTime }

    /// <summary>
    /// The application's own service: its name, title, icons and copyright from the server's
    /// Application element (empty when not set), the software update it offers (UpdateVersion,
    /// newer than the version installed here, at first its Version; UpdateRefusable false makes
    /// it mandatory) and the
    /// application rights (its Rights list).
    /// </summary>
    public class ApplicationServiceManager
    {
        private static readonly ApplicationServiceManager _myInstance = new ApplicationServiceManager();

        public static ApplicationServiceManager MyInstance
        {
            get { return _myInstance; }
        }

        private static string Setting(string name)
        {
            return File.Exists(Model.ServerFile) ? Model.Value(Model.Rows("Application").FirstOrDefault(), name) ?? string.Empty : string.Empty;
        }

        public string GetApplicationName() { return Setting("Name"); }
        public string GetApplicationTitle() { return Setting("Title"); }
        public string GetApplicationVersion() { return Setting("Version"); }
        public string GetApplicationCopyright() { return Setting("Copyright"); }
        public string GetCopyrightText() { return Setting("CopyrightText"); }

        public Icon GetApplicationIcon()
        {
            using (Stream stream = typeof(ApplicationServiceManager).Assembly.GetManifestResourceStream("Application.ico"))
                return new Icon(stream);
        }

        public Image GetApplicationLogoBig()
        {
            using (Icon icon = GetApplicationIcon())
                return new Bitmap(icon.ToBitmap(), 96, 96);
        }

        public Image GetApplicationLogoSmall()
        {
            using (Icon icon = GetApplicationIcon())
                return icon.ToBitmap();
        }

        private static Version InstalledVersion
        {
            get
            {
                string installed = Model.Value(Model.Local("Installation"), "Version") ?? Setting("Version");
                return string.IsNullOrEmpty(installed) ? Assembly.GetEntryAssembly().GetName().Version : new Version(installed);
            }
        }

        public ValidationView IsApplicationSoftwareUpdateAvailable()
        {
            string update = Setting("UpdateVersion");
            return new ValidationView(update.Length > 0 && new Version(update) > InstalledVersion);
        }

        /// <summary>Installs the offered version: it is the version of this cash desk from now on.</summary>
        public ValidationView UpdateApplicationSoftware()
        {
            string update = Setting("UpdateVersion");
            Model.SetLocal("Installation", new XElement("Installation", new XAttribute("Version", update)));
            return new ValidationView(true, "Version " + update + " is installed. The application closes; start it again.");
        }

        public ValidationView DoNotUpdateApplicationSoftware()
        {
            return Setting("UpdateRefusable") == "false"
                ? new ValidationView(false, "Version " + Setting("UpdateVersion") + " must be installed. The application closes.")
                : new ValidationView(true);
        }

        public ValidationView GetApplicationRight(ApplicationFunctionEnum function)
        {
            return new ValidationView(Setting("Rights").Split(',').Contains(function.ToString()));
        }

        public ValidationView IsApplicationConfigurationLevelChoiceAllowed()
        {
            return new ValidationView(Setting("Rights").Split(',').Contains("ConfigurationLevelChoice"));
        }

        public ValidationView IsApplicationSoftwareUpdateAllowed(LoginView login)
        {
            return Users.Right(login == null ? null : login.Id, "UpdateApplicationSoftware");
        }

        /// <summary>May the login's user use the function (a name of its Rights)?</summary>
        public ValidationView IsFunctionAllowed(LoginView login, string function)
        {
            return Users.Right(login == null ? null : login.Id, function);
        }

        public string GetHelpFilePath(LoginView login)
        {
            return Setting("HelpFile").Length == 0 ? string.Empty : Path.Combine(Model.Root, Setting("HelpFile"));
        }
    }
}
