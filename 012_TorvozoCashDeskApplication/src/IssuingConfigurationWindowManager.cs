/*
 * Backs the coder configuration dialog. The constructors load the localized texts and the
 * connection protocols offered by the issuing service, then copy the fields of a given
 * configuration view into the dialog's properties. GetUpdatedIssuingConfigurationView copies the
 * edited properties back into that same view. Both media getters go through it, so every call to
 * them also writes the dialog's current fields into the view. The parameterless constructor sets
 * only the texts and the Cancel result.
 */
using System.Linq;
using System.Windows.Forms;
using Torvozo.CashDeskServices;
using Torvozo.Internationalization;
using Torvozo.Services;
using TorvoZo.Windows.Forms;

namespace Torvozo.CashDeskApplication
{
    /// <summary>
    /// The coder (issuing) configuration dialog: it shows a configuration and writes the edits
    /// back into it (a new configuration of this cash desk when none was given). Without a
    /// configuration it is the empty window of the choice of the configuration level.
    /// </summary>
    public class IssuingConfigurationWindowManager : CashDeskPresentationLayer.IssuingConfigurationWindowManager
    {
        /// <summary>
        /// Domain number of this dialog's texts in the message store. The enum members below are
        /// the message numbers within that domain, so reordering them changes which message is
        /// fetched.
        /// </summary>
        private const int _cLocalizationDomain = 3;

        private enum LocalizationEnum
        {
            TitleText,
            DefinitionText,
        }

        private static string FindMessage(LocalizationEnum localizationNumber)
        {
            return LocalizedText.MyInstance.GetLocalizedText(MyLocalization.MdbFileName, _cLocalizationDomain, (int)localizationNumber);
        }

        private IssuingConfigurationView _issuingConfigurationView;

        public IssuingConfigurationWindowManager()
        {
            TitleText = FindMessage(LocalizationEnum.TitleText);
            DefinitionText = FindMessage(LocalizationEnum.DefinitionText);
            // Every instance starts as Cancel, so the result stays Cancel unless a confirming path
            // changes it.
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>setMainWindowLayout: the application's title above this dialog's; header: the header text below it.</summary>
        public IssuingConfigurationWindowManager(IssuingConfigurationView issuingConfigurationView, bool setMainWindowLayout, string header) : this()
        {
            _issuingConfigurationView = issuingConfigurationView;
            // With the main-window layout, the dialog's own localized title becomes the header and
            // TitleText is replaced by the application title. Otherwise the caller's header is
            // used and TitleText keeps the localized title.
            ControlHeader = setMainWindowLayout ? FindMessage(LocalizationEnum.TitleText) : header;
            if (setMainWindowLayout)
                TitleText = ApplicationServiceManager.MyInstance.GetApplicationTitle();
            // Each protocol becomes a pair of its Id and its display text; the Id, held in
            // RelatedObject, is what gets matched here and saved later.
            AvailableConnectionProtocols = IssuingServiceManager.MyInstance.GetConnectionProtocols().Select(p => new OneToOneRelationStruct(p.Id, p.StringRepresentation)).ToArray();
            if (issuingConfigurationView != null)
            {
                // The match is on the Id string. When the stored protocol is not among those
                // offered, FirstOrDefault yields the default value.
                ConnectionProtocol = AvailableConnectionProtocols.FirstOrDefault(p => (string)p.RelatedObject == issuingConfigurationView.ConnectionProtocol);
                RegionId = issuingConfigurationView.RegionId;
                RegionPassword = issuingConfigurationView.RegionPassword;
                ReaderId = issuingConfigurationView.ReaderId;
                ReaderPassword = issuingConfigurationView.ReaderPassword;
            }
        }

        public IssuingConfigurationView GetUpdatedIssuingConfigurationView()
        {
            // A dialog opened without a configuration creates one at cash-desk level on the first
            // call and keeps it, so later calls update the same object.
            if (_issuingConfigurationView == null)
                _issuingConfigurationView = new IssuingConfigurationView { Level = SettingsLevelEnum.CashDesk };
            // RelatedObject is the protocol Id string stored when the list was built, hence the
            // cast.
            _issuingConfigurationView.ConnectionProtocol = (string)ConnectionProtocol.RelatedObject;
            _issuingConfigurationView.RegionId = RegionId;
            _issuingConfigurationView.RegionPassword = RegionPassword;
            _issuingConfigurationView.ReaderId = ReaderId;
            _issuingConfigurationView.ReaderPassword = ReaderPassword;
            return _issuingConfigurationView;
        }

        public IssuingMediaConfigurationView[] GetUpdatedIssuingMediaConfigurations()
        {
            // Runs the full update first, so the view's fields are rewritten from the dialog
            // before its media list is returned.
            return GetUpdatedIssuingConfigurationView().IssuingMediaConfigurations;
        }

        public IssuingMediaPrintConfigurationView[] GetUpdatedIssuingPrintMediaConfigurations()
        {
            return GetUpdatedIssuingConfigurationView().IssuingMediaPrintConfigurations;
        }
    }
}
