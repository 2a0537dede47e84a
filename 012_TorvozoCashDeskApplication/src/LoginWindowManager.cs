using System.Windows.Forms;
using Torvozo.CashDeskServices;
using Torvozo.Internationalization;
using Torvozo.Services;
using TorvoZo.Windows.Forms;
using LoginView = Torvozo.CashDeskServices.LoginView;

namespace Torvozo.CashDeskApplication
{
    /// <summary>
    /// The login dialog, for a normal or supervisor login, the automatic logon or unlocking: the
    /// user and password typed are checked by the login service (in the mode of the login to
    /// fill); a refused login shows its message and the dialog stays open on the field at fault.
    /// The automatic logon confirmed is stored.
    /// </summary>
    public class LoginWindowManager : CashDeskPresentationLayer.LoginWindowManager
    {
        public enum LoginWindowManagerUsageEnum { NormalLogin, SupervisorLogin, UpdateAutoLogon, UnlockApplicationLogin }

        private const int _cLocalizationDomain = 2;

        private enum LocalizationEnum
        {
            NormalLogin,
            SupervisorLogin,
            UpdateAutoLogon,
            UnlockApplicationLogin,
            DefinitionText,
        }

        private static string FindMessage(LocalizationEnum localizationNumber)
        {
            return LocalizedText.MyInstance.GetLocalizedText(MyLocalization.MdbFileName, _cLocalizationDomain, (int)localizationNumber);
        }

        private readonly LoginView _loginToFill;
        private readonly LoginWindowManagerUsageEnum _usage;

        /// <summary>currentLogin: the login working now (or none); loginToFill: the login whose user is proposed.</summary>
        public LoginWindowManager(LoginView currentLogin, LoginView loginToFill, LoginWindowManagerUsageEnum usage)
        {
            _loginToFill = loginToFill;
            _usage = usage;
            TitleIcon = ApplicationServiceManager.MyInstance.GetApplicationIcon();
            TitleText = ApplicationServiceManager.MyInstance.GetApplicationTitle();
            ControlHeader = FindMessage((LocalizationEnum)usage);
            DefinitionText = FindMessage(LocalizationEnum.DefinitionText);
            Key = loginToFill == null ? string.Empty : loginToFill.Id;
            KeyEnabled = usage != LoginWindowManagerUsageEnum.UnlockApplicationLogin;
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>The login the dialog validated, or null.</summary>
        public LoginView ValidatedLogin { get; private set; }

        public override bool ConfirmLogin()
        {
            LoginView login = new LoginView { Id = Key, SaleProfilePassword = Password, LoginMode = _loginToFill == null ? LoginModeEnum.Normal : _loginToFill.LoginMode };
            LoginValidationView validation = LoginServiceManager.MyInstance.ValidateLogin(login);
            if (validation.Value != LoginValidationValueEnum.Ok_0)
            {
                OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(validation.Message, TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));
                FocusedControl = validation.Value == LoginValidationValueEnum.WrongOnLineCashPassword_4 ? CashDeskPresentationLayer.Controls4LoginWindowEnum.Pswd : CashDeskPresentationLayer.Controls4LoginWindowEnum.Key;
                return false;
            }
            ValidatedLogin = login;
            if (_usage == LoginWindowManagerUsageEnum.UpdateAutoLogon)
                HelperClass.ShowValidationViewMessage(this, LoginServiceManager.MyInstance.SetAutologon(login));
            DialogResult = DialogResult.OK;
            return true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && TitleIcon != null)
                TitleIcon.Dispose();
            base.Dispose(disposing);
        }
    }
}
