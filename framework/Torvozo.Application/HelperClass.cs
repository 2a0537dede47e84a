using System;
using System.Collections.Generic;
using Torvozo.CashDeskServices;
using Torvozo.Services;
using TorvoZo.Windows.Forms;

namespace Torvozo.Application
{
    /// <summary>
    /// The message boxes of the applications, asked of the owning window manager (so that its
    /// window shows them), and the data managers of the attribute editors.
    /// </summary>
    public static class HelperClass
    {
        private static StandardMessageBoxButtons Ask(WindowManager owner, StandardMessageBoxParameter parameters)
        {
            StandardMessageBoxEventArgs e = new StandardMessageBoxEventArgs(parameters);
            owner.OnStandardMessageBoxRequired(e);
            return e.Result;
        }

        private static StandardMessageBoxParameter Parameters(string text, string caption, StandardMessageBoxButtons buttons, StandardMessageBoxIcon icon)
        {
            return new StandardMessageBoxParameter { Text = text, Caption = caption ?? string.Empty, StandardMessageBoxButtons = buttons, StandardMessageBoxIcon = icon };
        }

        /// <summary>A box of the owner: its title, the text and the detail below it.</summary>
        private static StandardMessageBoxParameter Parameters(WindowManager owner, string text, string detailText, StandardMessageBoxButtons buttons, StandardMessageBoxIcon icon)
        {
            StandardMessageBoxParameter parameters = Parameters(text, owner.TitleText, buttons, icon);
            parameters.DetailText = detailText ?? string.Empty;
            return parameters;
        }

        /// <summary>Shows the message of a refusal (or of an information when Value is true); nothing without a message.</summary>
        public static void ShowValidationViewMessage(ValidationView validationView)
        {
            if (validationView != null && !string.IsNullOrEmpty(validationView.Message))
                StandardMessageBox.Show(Parameters(validationView.Message, string.Empty, StandardMessageBoxButtons.OK, validationView.Value ? StandardMessageBoxIcon.Information : StandardMessageBoxIcon.Exclamation));
        }

        public static void ShowValidationViewMessage(WindowManager owner, ValidationView validationView)
        {
            ShowValidationViewMessage(owner, validationView, string.Empty);
        }

        /// <summary>The same, with a legend above the message.</summary>
        public static void ShowValidationViewMessage(WindowManager owner, ValidationView validationView, string legend)
        {
            if (validationView == null || string.IsNullOrEmpty(validationView.Message))
                return;
            StandardMessageBoxParameter parameters = Parameters(validationView.Message, owner.TitleText, StandardMessageBoxButtons.OK, validationView.Value ? StandardMessageBoxIcon.Information : StandardMessageBoxIcon.Exclamation);
            parameters.HeaderMessage = legend ?? string.Empty;
            Ask(owner, parameters);
        }

        public static StandardMessageBoxButtons ShowQuestionMessageBox(WindowManager owner, string text, string detailText)
        {
            return Ask(owner, Parameters(owner, text, detailText, StandardMessageBoxButtons.YesNo, StandardMessageBoxIcon.Question));
        }

        /// <summary>A question answered by buttons of its own; returns the one chosen.</summary>
        public static OneToOneRelationStruct ShowQuestionMessageBox(WindowManager owner, string text, string detailText, List<OneToOneRelationStruct> buttons, OneToOneRelationStruct defaultButton)
        {
            StandardMessageBoxParameter parameters = Parameters(owner, text, detailText, StandardMessageBoxButtons.None, StandardMessageBoxIcon.Question);
            parameters.CustomButtons = buttons;
            parameters.DefaultCustomButton = defaultButton;
            Ask(owner, parameters);
            return parameters.CustomResult;
        }

        public static void ShowWarningMessageBox(WindowManager owner, string text, string detailText)
        {
            Ask(owner, Parameters(owner, text, detailText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Warning));
        }

        public static void ShowInformationMessageBox(WindowManager owner, string text, string detailText)
        {
            Ask(owner, Parameters(owner, text, detailText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Information));
        }

        /// <summary>The server must be named and the port 0 (default) or a port; a malformed address is typed in the mail window.</summary>
        public static ValidationView ValidateEMailConfiguration(EMailConfigurationView configuration)
        {
            if (configuration == null || string.IsNullOrEmpty(configuration.SMTPServerAddress))
                return new ValidationView(false, "The mail server is not configured.");
            if (configuration.SMTPPortNumber < 0 || configuration.SMTPPortNumber > 65535)
                return new ValidationView(false, "The port of the mail server is wrong.");
            return new ValidationView(true);
        }

        public static IMultilineStringDataControlManager GetMultilineStringAttributeTypeViewControlManager(MultilineStringAttributeTypeView attributeTypeView)
        {
            return new MultilineStringDataControlManager { Value = attributeTypeView.DefaultValue };
        }

        private class MultilineStringDataControlManager : IMultilineStringDataControlManager
        {
            public object Value { get; set; }

            public void Dispose()
            {
            }
        }
    }
}
