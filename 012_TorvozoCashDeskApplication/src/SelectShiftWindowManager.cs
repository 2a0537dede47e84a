using System;
using System.Linq;
using System.Windows.Forms;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.Internationalization;
using Torvozo.PresentationLayer;
using Torvozo.Services;
using LoginView = Torvozo.CashDeskServices.LoginView;

namespace Torvozo.CashDeskApplication
{
    /// <summary>The choice of a shift of this cash desk by accounting date (none: the cash desk has no shift).</summary>
    public class SelectShiftWindowManager : CashDeskPresentationLayer.SelectShiftWindowManager
    {
        private const int _cLocalizationDomain = 4;

        private enum LocalizationEnum
        {
            TitleText,
            DefinitionText,
        }

        internal static string FindMessage(int localizationNumber)
        {
            return LocalizedText.MyInstance.GetLocalizedText(MyLocalization.MdbFileName, _cLocalizationDomain, localizationNumber);
        }

        private readonly ShiftView[] _shifts;

        public SelectShiftWindowManager(LoginView login)
        {
            _shifts = ShiftServiceManager.MyInstance.GetShifts(login);
            AccountingDates = _shifts.Length == 0 ? null : _shifts.Select(s => s.AccountingDate.Date).Distinct().ToArray();
            TitleText = ApplicationServiceManager.MyInstance.GetApplicationTitle();
            ControlHeader = FindMessage((int)LocalizationEnum.TitleText);
            DefinitionText = FindMessage((int)LocalizationEnum.DefinitionText);
            DialogResult = DialogResult.Cancel;
        }

        protected override ShiftItem[] GetShifts(DateTime accountingDate)
        {
            return _shifts.Where(s => s.AccountingDate.Date == accountingDate.Date).Select(s => new ShiftItem(s.Id, s.AccountingDate, s.StringRepresentation)).ToArray();
        }
    }

    /// <summary>The pad of the shifts of this cash desk.</summary>
    public class ShiftObjectPadWindowManager : ObjectPadWindowManager
    {
        public ShiftObjectPadWindowManager(Torvozo.Services.LoginView login)
            : base(SelectShiftWindowManager.FindMessage(0), ShiftServiceManager.MyInstance.GetShifts(null))
        {
        }
    }

    /// <summary>The report window of a report of the shift of the context.</summary>
    public class ReportsWindowManager : CashDeskPresentationLayer.ReportsWindowManager
    {
        public ReportsWindowManager(Context context, ReportTypeEnum reportType)
        {
            TitleText = ApplicationServiceManager.MyInstance.GetApplicationTitle();
            ControlHeader = reportType.ToString();
            Report = ShiftServiceManager.MyInstance.GetShiftReport(context.Login, context.Shift, reportType);
            DialogResult = DialogResult.Cancel;
        }
    }
}
