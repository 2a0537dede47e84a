/*
 * Backs the on-line configuration dialog of the cash desk. The constructor copies a stored
 * configuration view, key login reader types and on-line service lists from the service singletons
 * into the presentation-layer properties. The property-change hook reloads the port list whenever
 * the key login reader type changes. The validation overrides turn the edited properties back into
 * views, ask OnLineServiceManager to validate them, and translate its result codes into
 * presentation-layer codes. GetUpdatedOnLineConfigurationView writes the edits back into the view
 * object passed to the constructor, so that object is state shared between construction and
 * saving.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using TorvoZo.Resources;
using TorvoZo.Resources.CashDeskServices;
using TorvoZo.Windows.Forms;

using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.Internationalization;
using Torvozo.Services;

namespace Torvozo.CashDeskApplication
{
    /// <summary>
    /// Concrete dialog manager that fills the presentation-layer base class from the cash desk
    /// service singletons and maps its edits back to service views.
    /// </summary>
    public class OnLineConfigurationWindowManager : CashDeskPresentationLayer.OnLineConfigurationWindowManager
    {
        #region Constants

        /// <summary>
        /// Localization domain passed with each LocalizationEnum ordinal to FindMessage; every text
        /// of this window is looked up under it.
        /// </summary>
        private const int _cLocalizationDomain = 47;

        #endregion // Constants

        #region Fields

        /// <summary>
        /// Loaded only when the window acts as the main window and stays null otherwise, which is
        /// why Dispose checks it before releasing it.
        /// </summary>
        private Icon _applicationIcon;
        /// <summary>
        /// Configuration view given to the constructor. It may be null; then the configuration
        /// properties are not seeded from it and GetUpdatedOnLineConfigurationView returns null.
        /// </summary>
        private readonly OnLineConfigurationView _onLineConfigurationView;

        #endregion // Fields

        #region Constructors

        public OnLineConfigurationWindowManager (OnLineConfigurationView onLineConfigurationView, Boolean setMainWindowLayout)
        {
            ValidationView _touchScreenRight;

            // A null right counts as allowed, so the touch screen extension is switched off only
            // when a right comes back with Value false.
            _touchScreenRight = TouchScreenServiceManager.MyInstance.GetTouchScreenRight();

            UseTouchScreenExtension = _touchScreenRight == null || _touchScreenRight.Value;

            DefinitionText = FindMessage(LocalizationEnum.DefinitionText);
            // _defaultImage is a field initializer, and instance field initializers run before the
            // constructor body, so it is already loaded here.
            DefinitionImage = _defaultImage;

            // As the main window, the title bar shows the application icon and title and the
            // dialog title moves into the header. Otherwise the dialog's own icon and localized
            // title are used and the header starts empty.
            if (setMainWindowLayout)
            {
                #region Set main window layout

                _applicationIcon = ApplicationServiceManager.MyInstance.GetApplicationIcon();

                TitleIcon = _applicationIcon;

                TitleText = ApplicationServiceManager.MyInstance.GetApplicationTitle();
                ControlHeader = FindMessage(LocalizationEnum.TitleText);

                #endregion // Set main window layout
            }
            else
            {
                #region Set window layout

                TitleIcon = _defaultIcon;
                    
                TitleText = FindMessage(LocalizationEnum.TitleText);
                ControlHeader = string.Empty;

                #endregion // Set window layout
            }

            _onLineConfigurationView = onLineConfigurationView;

            // Only with a stored view is the header extended by the local configuration text and
            // are the edited properties seeded; without it they are left unassigned here.
            if (_onLineConfigurationView != null)
            {
                String _localConfigurationHeaderText;

                _localConfigurationHeaderText = HelperClass.FormatLocalConfigurationHeader();

                // In main-window mode the header becomes the localized title and the local
                // configuration text joined through the StringConcatenationColon format. Otherwise
                // it is only the local configuration text.
                if (setMainWindowLayout)
                    ControlHeader = string.Format(LocalizedText.StringConcatenationColon, ControlHeader, _localConfigurationHeaderText);
                else
                    ControlHeader = _localConfigurationHeaderText;

                // Copies the stored values into the bindable properties.
                // GetUpdatedOnLineConfigurationView copies the same set back the other way, so a
                // new setting has to be added in both places.
                UseStandardConfiguration                    = _onLineConfigurationView.UseStandardConfiguration;

                StandardConfigurationPortNumber             = _onLineConfigurationView.StandardConfigurationPortNumber;
                StandardConfigurationServer                 = _onLineConfigurationView.StandardConfigurationServer;
                StandardConfigurationTimeoutInSeconds       = _onLineConfigurationView.StandardConfigurationTimeoutInSeconds;
                StandardConfigurationUseSecuredProtocol     = _onLineConfigurationView.StandardConfigurationUseSecuredProtocol;

                UseExtendedConfiguration                    = _onLineConfigurationView.UseExtendedConfiguration;

                ExtendedConfigurationPortNumber             = _onLineConfigurationView.ExtendedConfigurationPortNumber;
                ExtendedConfigurationServer                 = _onLineConfigurationView.ExtendedConfigurationServer;
                ExtendedConfigurationTimeoutInSeconds       = _onLineConfigurationView.ExtendedConfigurationTimeoutInSeconds;
                ExtendedConfigurationUseSecuredProtocol     = _onLineConfigurationView.ExtendedConfigurationUseSecuredProtocol;

                ClientShortName                             = _onLineConfigurationView.ClientShortName;
                ClientUserShortName                         = _onLineConfigurationView.ClientUserShortName;
                ClientUserPassword                          = _onLineConfigurationView.ClientUserPassword;

                PointOfSaleShortName                        = _onLineConfigurationView.PointOfSaleShortName;

                UseKeyLogin                                 = _onLineConfigurationView.UseKeyLogin;
            }

            {
                ListItemView[] _keyLoginReaderTypes;

                // Reader types are wrapped as relations whose RelatedObject is the ListItemView
                // itself, so the Id can be read back later by casting.
                _keyLoginReaderTypes = OnLineServiceManager.MyInstance.GetKeyLoginReaderTypes();

                if (_keyLoginReaderTypes != null && 0 < _keyLoginReaderTypes.Length)
                {
                    List<OneToOneRelationStruct> _keyLoginReaderTypesList;

                    OneToOneRelationStruct _keyLoginReaderType;

                    _keyLoginReaderTypesList = new List<OneToOneRelationStruct>();

                    _keyLoginReaderType = new OneToOneRelationStruct();

                    foreach (ListItemView _keyLoginReaderTypesItem in _keyLoginReaderTypes)
                    {
                        OneToOneRelationStruct _keyLoginReaderTypeItem;

                        _keyLoginReaderTypeItem = new OneToOneRelationStruct(_keyLoginReaderTypesItem, _keyLoginReaderTypesItem.StringRepresentation);
                        _keyLoginReaderTypesList.Add(_keyLoginReaderTypeItem);

                        // RelatedObject is null only before the first assignment, so the first
                        // item becomes the fallback, and any later item whose Id equals the stored
                        // KeyLoginReaderTypeId replaces it. Example: items with Ids 1, 2 and 3 and
                        // a stored Id 2 select item 2; a stored Id 9 leaves item 1 selected.
                        if (_keyLoginReaderType.RelatedObject == null || (_onLineConfigurationView != null && _onLineConfigurationView.KeyLoginReaderTypeId == _keyLoginReaderTypesItem.Id))
                            _keyLoginReaderType = _keyLoginReaderTypeItem;
                    }

                    AvailableKeyLoginReaderTypes    = _keyLoginReaderTypesList.ToArray();
                    KeyLoginReaderType              = _keyLoginReaderType;
                }
                else
                {
                    // With no reader types the list is cleared and an empty relation is selected,
                    // which GetUpdatedOnLineConfigurationView stores as an empty
                    // KeyLoginReaderTypeId.
                    AvailableKeyLoginReaderTypes    = null;
                    KeyLoginReaderType              = new OneToOneRelationStruct();
                }
            }

            {
                OnLineServiceView[] _onLineServices;

                // The service manager receives the stored view itself, which may be null.
                _onLineServices = OnLineServiceManager.MyInstance.GetOnLineServices(_onLineConfigurationView);

                // When the manager returns null, both service list properties are left untouched
                // here.
                if (_onLineServices != null)
                {
                    List<CashDeskPresentationLayer.OnLineService> _standardConfigurationOnLineServices;
                    List<CashDeskPresentationLayer.OnLineService> _extendedConfigurationOnLineServices;

                    CashDeskPresentationLayer.OnLineService _onLineService;

                    // Both lists are sized to the full count because either one may receive every
                    // entry.
                    _standardConfigurationOnLineServices    = new List<CashDeskPresentationLayer.OnLineService>(_onLineServices.Length);
                    _extendedConfigurationOnLineServices    = new List<CashDeskPresentationLayer.OnLineService>(_onLineServices.Length);

                    foreach (OnLineServiceView _onLineServicesItem in _onLineServices)
                    {
                        _onLineService = new CashDeskPresentationLayer.OnLineService();

                        _onLineService.Id                   = _onLineServicesItem.Id;
                        _onLineService.Name                 = _onLineServicesItem.StringRepresentation;

                        _onLineService.Server               = _onLineServicesItem.Server;
                        _onLineService.PortNumber           = _onLineServicesItem.PortNumber;
                        _onLineService.UseSecuredProtocol   = _onLineServicesItem.UseSecuredProtocol;

                        _onLineService.ServiceAddress       = _onLineServicesItem.ServiceAddress;
                        _onLineService.TimeoutInSeconds     = _onLineServicesItem.TimeoutInSeconds;

                        // Any type other than ExtendedConfiguration, including unlisted values,
                        // goes to the standard list. GetUpdatedOnLineServiceViews later sets Type
                        // again from the list an entry sits in.
                        switch (_onLineServicesItem.Type)
                        {
                            default:
                                _standardConfigurationOnLineServices.Add(_onLineService);
                                break;
                            case OnLineServiceTypeEnum.ExtendedConfiguration:
                                _extendedConfigurationOnLineServices.Add(_onLineService);
                                break;
                        }
                    }

                    // Within each list the entries keep the order the service manager returned.
                    StandardConfigurationOnLineServices = _standardConfigurationOnLineServices.ToArray();
                    ExtendedConfigurationOnLineServices = _extendedConfigurationOnLineServices.ToArray();
                }
            }

            {
                ValidationView _isExtendedConfigurationSpecificationAllowed;

                _isExtendedConfigurationSpecificationAllowed = OnLineServiceManager.MyInstance.IsExtendedConfigurationSpecificationAllowed();

                // As with the touch screen right, a null answer is treated as allowed.
                IsExtendedConfigurationAllowed              = _isExtendedConfigurationSpecificationAllowed == null || _isExtendedConfigurationSpecificationAllowed.Value;

                ClientShortNameLabel                        = OnLineServiceManager.MyInstance.GetClientLabel();

                // Starts as Cancel, so the dialog reports cancellation unless the result is
                // changed later.
                DialogResult                                = DialogResult.Cancel;
            }
        }

        #endregion // Constructors

        #region Event host methods

        /// <summary>
        /// Runs the base handling first, then reacts only to KeyLoginReaderType changes by
        /// reloading the port list for the new reader type and choosing a port that fits it.
        /// </summary>
        protected override void OnPropertyChanged(PropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);

            if (e.PropertyName == "KeyLoginReaderType")
            {
                String              _onLineReaderTypeId;
                ListItemView[]      _keyLoginPorts;

                // An empty relation, or a related object that is not a ListItemView, queries the
                // ports with an empty reader type Id.
                _onLineReaderTypeId = KeyLoginReaderType.RelatedObject is ListItemView ?
                    ((ListItemView) KeyLoginReaderType.RelatedObject).Id :
                    String.Empty;

                // Called on each reader type change, so the available ports are always those
                // reported for the current reader type.
                _keyLoginPorts = OnLineServiceManager.MyInstance.GetKeyLoginPorts(_onLineReaderTypeId);

                if (_keyLoginPorts != null && 0 < _keyLoginPorts.Length)
                {
                    List<OneToOneRelationStruct>    _keyLoginPortsList;
                    OneToOneRelationStruct          _keyLoginPort;

                    _keyLoginPortsList  = new List<OneToOneRelationStruct>(_keyLoginPorts.Length);
                    _keyLoginPort       = new OneToOneRelationStruct();

                    foreach (ListItemView _keyLoginPortsItem in _keyLoginPorts)
                    {
                        OneToOneRelationStruct _keyLoginPortsItemValue;

                        _keyLoginPortsItemValue = new OneToOneRelationStruct(_keyLoginPortsItem, _keyLoginPortsItem.StringRepresentation);
                        _keyLoginPortsList.Add(_keyLoginPortsItemValue);

                        // Remembers the new list entry that matches the currently selected port,
                        // so a port that also exists for the new reader type stays selected.
                        if (KeyLoginPort.RelatedObject is ListItemView && ((ListItemView) KeyLoginPort.RelatedObject).Id == _keyLoginPortsItem.Id)
                            _keyLoginPort = _keyLoginPortsItemValue;
                    }

                    AvailableKeyLoginPorts = _keyLoginPortsList.ToArray();

                    // If the current port is not in the new list, the first port is taken and the
                    // loop then looks for the port Id stored in the configuration view, stopping
                    // at the first match. Example: ports A, B and C with a stored Id C end on C;
                    // with no stored match A stays selected.
                    if (_keyLoginPort.RelatedObject != null)
                        KeyLoginPort = _keyLoginPort;
                    else if (AvailableKeyLoginPorts != null && 0 < AvailableKeyLoginPorts.Length)
                    {
                        KeyLoginPort = new OneToOneRelationStruct();

                        foreach (OneToOneRelationStruct _keyLoginPortItem in AvailableKeyLoginPorts)
                        {
                            if (KeyLoginPort.RelatedObject == null)
                                KeyLoginPort = _keyLoginPortItem;
                            else
                            {
                                if (_keyLoginPortItem.RelatedObject is ListItemView)
                                {
                                    if (_onLineConfigurationView != null && ((ListItemView) _keyLoginPortItem.RelatedObject).Id == _onLineConfigurationView.KeyLoginPortId)
                                    {
                                        KeyLoginPort = _keyLoginPortItem;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    // No ports for this reader type: the list is cleared and an empty selection is
                    // stored, which later becomes an empty KeyLoginPortId.
                    AvailableKeyLoginPorts  = null;
                    KeyLoginPort            = new OneToOneRelationStruct();
                }
            }
        }

        #endregion // Event host methods

        #region IDisposable Members

        /// <summary>
        /// Releases the icons and the image only on explicit disposal (disposing true); otherwise
        /// only the base runs. Each field is null-checked because _applicationIcon is set only in
        /// main-window mode.
        /// </summary>
        protected override void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                #region Release unmanaged resources

                if (_applicationIcon != null)
                    _applicationIcon.Dispose();

                #endregion // Release unmanaged resources

                #region Release managed resources

                if (_defaultIcon != null)
                    _defaultIcon.Dispose();

                if (_defaultImage != null)
                    _defaultImage.Dispose();

                #endregion // Release managed resources
            }

            base.Dispose(disposing);
        }

        #endregion // IDisposable Members

        #region CashDeskPresentationLayer.OnLineConfigurationWindowManager Members

        /// <summary>
        /// Converts the presentation-layer service into a view and lets OnLineServiceManager build
        /// the address; a null service is passed on as a null view.
        /// </summary>
        public override String GetOnLineServiceFullAddress (CashDeskPresentationLayer.OnLineService onLineService)
        {
            if (Disposed)
                throw new ObjectDisposedException(GetType().Name);

            return OnLineServiceManager.MyInstance.GetFullAddress(GetOnLineServiceViewFrom(onLineService));
        }

        public override OnLineServiceValidityEnum IsOnLineServiceValid(CashDeskPresentationLayer.OnLineService onLineService)
        {
            if (Disposed)
                throw new ObjectDisposedException(GetType().Name);

            {
                OnLineServiceView _onLineService;
                OnLineServiceValidationView _validationResult;

                _onLineService      = GetOnLineServiceViewFrom(onLineService);
                _validationResult   = OnLineServiceManager.MyInstance.ValidateOnLineService(_onLineService);

                // A non-valid result is shown in an exclamation message box titled with the window
                // title before the code is mapped, so callers receive the code after the message
                // has been raised.
                if (_validationResult != null && _validationResult.Value != OnLineServiceValidationValueEnum.Valid)
                    OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(_validationResult.Message, TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));

                // Each service validation code maps to the presentation code of the same name, and
                // any value not listed falls through to Valid.
                switch (_validationResult.Value)
                {
                    case OnLineServiceValidationValueEnum.Valid:
                        return OnLineServiceValidityEnum.Valid;
                    case OnLineServiceValidationValueEnum.Invalid:
                        return OnLineServiceValidityEnum.Invalid;
                    case OnLineServiceValidationValueEnum.InvalidPortNumber:
                        return OnLineServiceValidityEnum.InvalidPortNumber;
                    case OnLineServiceValidationValueEnum.InvalidServer:
                        return OnLineServiceValidityEnum.InvalidServer;
                    case OnLineServiceValidationValueEnum.InvalidServiceAddress:
                        return OnLineServiceValidityEnum.InvalidServiceAddress;
                    case OnLineServiceValidationValueEnum.InvalidTimeoutInSeconds:
                        return OnLineServiceValidityEnum.InvalidTimeoutInSeconds;
                    default:
                        return OnLineServiceValidityEnum.Valid;
                }
            }
        }

        public override OnLineConfigurationValidityEnum IsOnLineConfigurationValid ()
        {
            if (Disposed)
                throw new ObjectDisposedException(GetType().Name);

            {
                OnLineConfigurationView _onLineConfigurationView;
                OnLineServiceView[] _onLineServices;

                OnLineConfigurationValidationView _validationResult;

                // Both views are rebuilt from the current property values, so validation sees the
                // user's edits. Building the configuration view also writes those edits into the
                // stored view object.
                _onLineConfigurationView    = GetUpdatedOnLineConfigurationView();
                _onLineServices             = GetUpdatedOnLineServiceViews();

                _validationResult           = OnLineServiceManager.MyInstance.ValidateOnLineConfiguration(_onLineConfigurationView, _onLineServices);

                if (_validationResult != null && _validationResult.Value != OnLineConfigurationValidationValueEnum.Valid)
                    OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(_validationResult.Message, TitleText, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation));

                // Invalid and InvalidUsage both collapse to Invalid, the remaining codes map one
                // to one, and unlisted values become Valid.
                switch (_validationResult.Value)
                {
                    case OnLineConfigurationValidationValueEnum.Invalid:
                    case OnLineConfigurationValidationValueEnum.InvalidUsage:
                        return OnLineConfigurationValidityEnum.Invalid;
                    case OnLineConfigurationValidationValueEnum.Valid:
                        return OnLineConfigurationValidityEnum.Valid;
                    case OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationPortNumber:
                        return OnLineConfigurationValidityEnum.InvalidStandardConfigurationPortNumber;
                    case OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationServer:
                        return OnLineConfigurationValidityEnum.InvalidStandardConfigurationServer;
                    case OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationOnLineService:
                        return OnLineConfigurationValidityEnum.InvalidStandardConfigurationOnLineService;
                    case OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationOnLineServiceAddress:
                        return OnLineConfigurationValidityEnum.InvalidStandardConfigurationOnLineServiceAddress;
                    case OnLineConfigurationValidationValueEnum.InvalidStandardConfigurationTimeoutInSeconds:
                        return OnLineConfigurationValidityEnum.InvalidStandardConfigurationTimeoutInSeconds;
                    case OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationPortNumber:
                        return OnLineConfigurationValidityEnum.InvalidExtendedConfigurationPortNumber;
                    case OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationServer:
                        return OnLineConfigurationValidityEnum.InvalidExtendedConfigurationServer;
                    case OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationOnLineService:
                        return OnLineConfigurationValidityEnum.InvalidExtendedConfigurationOnLineService;
                    case OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationOnLineServiceAddress:
                        return OnLineConfigurationValidityEnum.InvalidExtendedConfigurationOnLineServiceAddress;
                    case OnLineConfigurationValidationValueEnum.InvalidExtendedConfigurationTimeoutInSeconds:
                        return OnLineConfigurationValidityEnum.InvalidExtendedConfigurationTimeoutInSeconds;
                    case OnLineConfigurationValidationValueEnum.InvalidClientUserShortName:
                        return OnLineConfigurationValidityEnum.InvalidClientUserShortName;
                    case OnLineConfigurationValidationValueEnum.InvalidClientShortName:
                        return OnLineConfigurationValidityEnum.InvalidClientShortName;
                    case OnLineConfigurationValidationValueEnum.InvalidPointOfSaleShortName:
                        return OnLineConfigurationValidityEnum.InvalidPointOfSaleShortName;
                    case OnLineConfigurationValidationValueEnum.InvalidClientUserPassword:
                        return OnLineConfigurationValidityEnum.InvalidClientUserPassword;
                    case OnLineConfigurationValidationValueEnum.InvalidKeyLoginReaderTypeId:
                        return OnLineConfigurationValidityEnum.InvalidKeyLoginReaderTypeId;
                    case OnLineConfigurationValidationValueEnum.InvalidKeyLoginPortId:
                        return OnLineConfigurationValidityEnum.InvalidKeyLoginPortId;
                    case OnLineConfigurationValidationValueEnum.KeyLoginReaderIsNotAvailable:
                        return OnLineConfigurationValidityEnum.KeyLoginReaderIsNotAvailable;
                    case OnLineConfigurationValidationValueEnum.InvalidUsageOfExtendedConfiguration:
                        return OnLineConfigurationValidityEnum.InvalidUsageOfExtendedConfiguration;
                    default:
                        return OnLineConfigurationValidityEnum.Valid;
                }
            }
        }

        #region Auxiliary methods

        /// <summary>
        /// Writes every edited property back into the view received by the constructor and returns
        /// that same instance, so the caller's object changes even if validation then fails.
        /// Returns null when no view was given.
        /// </summary>
        public OnLineConfigurationView GetUpdatedOnLineConfigurationView ()
        {
            if (_onLineConfigurationView == null)
                return null;

            _onLineConfigurationView.UseStandardConfiguration                   = UseStandardConfiguration;

            _onLineConfigurationView.StandardConfigurationPortNumber            = StandardConfigurationPortNumber;
            _onLineConfigurationView.StandardConfigurationServer                = StandardConfigurationServer;
            _onLineConfigurationView.StandardConfigurationTimeoutInSeconds      = StandardConfigurationTimeoutInSeconds;
            _onLineConfigurationView.StandardConfigurationUseSecuredProtocol    = StandardConfigurationUseSecuredProtocol;

            _onLineConfigurationView.UseExtendedConfiguration                   = UseExtendedConfiguration;

            _onLineConfigurationView.ExtendedConfigurationPortNumber            = ExtendedConfigurationPortNumber;
            _onLineConfigurationView.ExtendedConfigurationServer                = ExtendedConfigurationServer;
            _onLineConfigurationView.ExtendedConfigurationTimeoutInSeconds      = ExtendedConfigurationTimeoutInSeconds;
            _onLineConfigurationView.ExtendedConfigurationUseSecuredProtocol    = ExtendedConfigurationUseSecuredProtocol;

            _onLineConfigurationView.ClientShortName                            = ClientShortName;
            _onLineConfigurationView.ClientUserShortName                        = ClientUserShortName;
            _onLineConfigurationView.ClientUserPassword                         = ClientUserPassword;

            _onLineConfigurationView.PointOfSaleShortName                       = PointOfSaleShortName;

            _onLineConfigurationView.UseKeyLogin                                = UseKeyLogin;
            // A selection that is empty or not a ListItemView is stored as an empty Id; the same
            // rule applies to the port below.
            _onLineConfigurationView.KeyLoginReaderTypeId                       = KeyLoginReaderType.RelatedObject is ListItemView ? ((ListItemView) KeyLoginReaderType.RelatedObject).Id : String.Empty;
            _onLineConfigurationView.KeyLoginPortId                             = KeyLoginPort.RelatedObject is ListItemView ? ((ListItemView) KeyLoginPort.RelatedObject).Id : String.Empty;

            return _onLineConfigurationView;
        }
        /// <summary>
        /// Builds one flat array with all standard services first and the extended ones after, each
        /// tagged with the Type of the list it came from. Example: 3 standard and 2 extended
        /// entries give capacity 3, then 5, and an array of 5 with the extended pair at indexes 3
        /// and 4.
        /// </summary>
        public OnLineServiceView[] GetUpdatedOnLineServiceViews ()
        {
            List<OnLineServiceView> _onLineServicesList;

            _onLineServicesList = new List<OnLineServiceView>();

            if (StandardConfigurationOnLineServices != null)
            {
                OnLineServiceView _onLineService;

                _onLineServicesList.Capacity = StandardConfigurationOnLineServices.Length;

                foreach (CashDeskPresentationLayer.OnLineService _standardConfigurationOnLineService in StandardConfigurationOnLineServices)
                {
                    _onLineService = GetOnLineServiceViewFrom(_standardConfigurationOnLineService);
                    _onLineService.Type = OnLineServiceTypeEnum.StandardConfiguration;
                    _onLineServicesList.Add(_onLineService);
                }
            }

            if (ExtendedConfigurationOnLineServices != null)
            {
                OnLineServiceView _onLineService;

                // Count plus the extended length is never below Count, so setting Capacity cannot
                // throw here.
                _onLineServicesList.Capacity = _onLineServicesList.Count + ExtendedConfigurationOnLineServices.Length;

                foreach (CashDeskPresentationLayer.OnLineService _extendedConfigurationOnLineService in ExtendedConfigurationOnLineServices)
                {
                    _onLineService = GetOnLineServiceViewFrom(_extendedConfigurationOnLineService);
                    _onLineService.Type = OnLineServiceTypeEnum.ExtendedConfiguration;
                    _onLineServicesList.Add(_onLineService);
                }
            }

            return _onLineServicesList.ToArray();
        }
        /// <summary>
        /// Copies the editable fields into a new view but leaves Type unset; callers that need a
        /// type set it afterwards. A null input gives null.
        /// </summary>
        private OnLineServiceView GetOnLineServiceViewFrom(CashDeskPresentationLayer.OnLineService onLineService)
        {
            OnLineServiceView _onLineService;

            if (onLineService == null)
                return null;

            _onLineService                  = new OnLineServiceView(onLineService.Id, onLineService.Name);

            _onLineService.Server           = onLineService.Server;
            _onLineService.PortNumber       = onLineService.PortNumber;
            _onLineService.UseSecuredProtocol = onLineService.UseSecuredProtocol;

            _onLineService.ServiceAddress   = onLineService.ServiceAddress;
            _onLineService.TimeoutInSeconds = onLineService.TimeoutInSeconds;

            return _onLineService;
        }

        #endregion // Auxiliary methods

        #endregion // CashDeskPresentationLayer.OnLineConfigurationWindowManager Members

        #region Auxiliary methods

        /// <summary>
        /// Each member's ordinal is its message number within the localization domain, so TitleText
        /// is 0 and DefinitionText is 1. Reordering or inserting members changes which texts are
        /// loaded.
        /// </summary>
        enum LocalizationEnum
        {
            TitleText,
            DefinitionText,

            OnLineConfigurationIsWrong,

            Name,
            Address,
            Info
        };

        /// <summary>
        /// Looks up a text by combining MyLocalization.MdbFileName, the domain constant and the
        /// enum ordinal; for example, DefinitionText asks for message 1 of the domain.
        /// </summary>
        static String FindMessage(LocalizationEnum localizationNumber)
        {
            return LocalizedText.MyInstance.GetLocalizedText(MyLocalization.MdbFileName, _cLocalizationDomain, (int)localizationNumber);
        }

        #endregion // Auxiliary methods

        #region Member variables

        /// <summary>
        /// Both are created as field initializers for every instance, whichever layout is chosen,
        /// and released in Dispose. _defaultIcon is shown only in the non-main layout, while
        /// _defaultImage always serves as the definition image.
        /// </summary>
        private Icon _defaultIcon = ((ResourceAccessorNew) ResourceAccessor.MyInstance).GetIcon("TorvoZo.Resources.CashDeskServices.Actions.ClientServer-Configuration");
        private Image _defaultImage = ((ResourceAccessorNew) ResourceAccessor.MyInstance).GetBitmap("TorvoZo.Resources.CashDeskServices.Actions.ClientServer-Configuration", 32, 32);

        #endregion // Member variables
    }
}
