/*
 * Drives the cash desk startup as a fixed chain of steps behind a splash screen, then runs the
 * main window until the user leaves. RunApplication calls the Handle* methods in order: software
 * update, on-line configuration, login, issuing configuration, then firmware and peripherals in
 * normal login mode, and finally the shift. Each step can show a dialog or message box and can ask
 * for exit through an out flag. Three BackgroundWorker objects preload data next to this chain,
 * and their results are collected in WaitWorkersWorkCompleted. A failed validation view sends
 * control back to a retry loop that reruns only the steps that reported a problem. Every step name
 * in ProgressEnum is turned into splash text and a percentage by SplasherReportProgress.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Torvozo.CashDeskPresentationLayer;
using Torvozo.CashDeskServices;
using Torvozo.Helpers;
using Torvozo.Internationalization;
using Torvozo.Services;
using LoginView = Torvozo.CashDeskServices.LoginView;
using TorvoZo.Windows.Forms;

namespace Torvozo.CashDeskApplication {
    /// <summary>
    /// Single loader reached through MyInstance; it owns the splash screen settings, the preload
    /// workers and the flag that keeps the shift and window loop running.
    /// </summary>
    public class CashDeskLoader : IDisposable {

        #region Localization Enum

        /// <summary>
        /// Each value's integer is used as the text number inside the localization domain, so
        /// members must keep their order. SplasherReportProgress also looks up members by name,
        /// using the part of a ProgressEnum name before its underscore.
        /// </summary>
        internal enum LocalizationEnum {
            ShiftToAdjust,
            ShiftToConsult,
            ErrorLogin,
            ErrorShift,
            UpdateFirmwaresQuestion,
            UpdateFirmwaresQuestionHeaderTime,
            UpdateFirmwaresSucess,
            ApplicationIsStarting,
            HandleOnLineConfiguration,
            HandleLogin,
            HandleIssuingConfiguration,
            HandlePaymentTerminal,
            HandleShift,
            HandleFirmwaresUpdate,
            OpeningCashDeskWindow,
            UpdatingCodingUnitFirmware,
            HandleSoftwareUpdate,
            SoftwareUpdateAvailable,
            ValidateLogin,
            HandleFiscalDevice,
            HandleCustomerDisplay,
            PreLoadApplicationFailed,
            WaitForWorkers,
        }

        /// <summary>
        /// Localization domain passed to every text lookup made by FindMessage.
        /// </summary>
        private const int _cLocalizationDomain = 26;
        /// <summary>
        /// Returns the localized text from the shared text table for the given message, keyed by
        /// this class's domain and the enum's integer value, so ErrorLogin (third member) is looked
        /// up as number 2.
        /// </summary>
        internal static string FindMessage(LocalizationEnum localizationNumber) {
            return LocalizedText.MyInstance.GetLocalizedText(MyLocalization.MdbFileName, _cLocalizationDomain, (int)localizationNumber);
        }

        #endregion Localization Enum

        #region Reporting Progress Values

        /// <summary>
        /// Each name is "StepName_Number": the part before the underscore selects a
        /// LocalizationEnum message, and the number after it is the progress on a 0 to 1300 scale.
        /// SplasherReportProgress parses the names at run time, so a renamed member changes both
        /// the shown text and the bar.
        /// </summary>
        internal enum ProgressEnum {
            ApplicationIsStarting_0 = 0,
            HandleSoftwareUpdate_100 = 100,
            HandleSoftwareUpdate_120 = HandleSoftwareUpdate_100 + 20,
            HandleSoftwareUpdate_140 = HandleSoftwareUpdate_120 + 20,
            HandleSoftwareUpdate_160 = HandleSoftwareUpdate_140 + 20,
            HandleSoftwareUpdate_180 = HandleSoftwareUpdate_160 + 20,
            HandleOnLineConfiguration_200 = 200,
            HandleOnLineConfiguration_220 = HandleOnLineConfiguration_200 + 20,
            HandleOnLineConfiguration_240 = HandleOnLineConfiguration_220 + 20,
            HandleOnLineConfiguration_250 = HandleOnLineConfiguration_240 + 10,
            HandleOnLineConfiguration_270 = HandleOnLineConfiguration_250 + 20,
            HandleOnLineConfiguration_290 = HandleOnLineConfiguration_270 + 20,
            HandleLogin_300 = 300,
            HandleLogin_330 = HandleLogin_300 + 30,
            HandleLogin_350 = HandleLogin_330 + 20,
            HandleLogin_360 = HandleLogin_350 + 10,
            HandleLogin_380 = HandleLogin_360 + 20,
            HandleLogin_390 = HandleLogin_380 + 10,
            HandleIssuingConfiguration_400 = 400,
            HandleIssuingConfiguration_450 = HandleIssuingConfiguration_400 + 50,
            HandleIssuingConfiguration_470 = HandleIssuingConfiguration_450 + 20,
            HandleFirmwaresUpdate_600 = 600,
            HandleFirmwaresUpdate_610 = HandleFirmwaresUpdate_600 + 10,
            HandleFirmwaresUpdate_680 = HandleFirmwaresUpdate_610 + 70,
            HandlePaymentTerminal_700 = 700,
            HandlePaymentTerminal_750 = HandlePaymentTerminal_700 + 50,
            HandleFiscalDevice_800 = 800,
            HandleFiscalDevice_850 = HandleFiscalDevice_800 + 50,
            HandleCustomerDisplay_900 = 900,
            HandleCustomerDisplay_950 = HandleCustomerDisplay_900 + 50,
            /// <summary>
            /// Its prefix matches LocalizationEnum.WaitForWorkers, so the splash shows that message
            /// at about 76 percent (1000 / 1300 * 100, truncated).
            /// </summary>
            WaitForWorkers_1000 = 1000,
            HandleShift_1100 = 1100,
            HandleShift_1150 = HandleShift_1100 + 50,
            OpeningCashDeskWindow_1200 = 1200,
            /// <summary>
            /// Upper bound of the scale: SplasherReportProgress reads 1300 from this name as the
            /// maximum. "XXEnd" matches no LocalizationEnum member, so this step shows only the
            /// application line at 100 percent.
            /// </summary>
            XXEnd_1300 = 1300,
        }

        #endregion Reporting Progress Values

        /// <summary>
        /// Shared instance, created once by the static field initializer below; the constructor is
        /// private.
        /// </summary>
        public static CashDeskLoader MyInstance {
            get {
                return _myInstance;
            }
        }
        /// <summary>
        /// Built when the type is first used, which runs the constructor and so reads application
        /// data from ApplicationServiceManager at that moment.
        /// </summary>
        private static CashDeskLoader _myInstance = new CashDeskLoader();
     
        /// <summary>
        /// Settings object handed to Splasher.MyInstance.Start on every SplasherStart call; its
        /// names and title also supply the splash status text and message box captions.
        /// </summary>
        public SplashScreenManager SplashScreenManager { get; private set; }
        /// <summary>
        /// Set only from CashDeskWindowManager after the main cash desk window closes, so it stays
        /// false in semi-payment mode and on any early exit.
        /// </summary>
        public bool ApplicationMustRestart { get; private set; }
        /// <summary>
        /// Checked on entry to RunApplication, which throws ObjectDisposedException when it is
        /// true.
        /// </summary>
        private bool Disposed { get; set; }

        /// <summary>
        /// Its DoWork handler is called directly by RunApplication, so the worker object only
        /// serves as the sender argument; it is disposed together with the others once all preloads
        /// succeed.
        /// </summary>
        private BackgroundWorker _workerPreLoadCrystalReports = new BackgroundWorker();
        /// <summary>
        /// Started before the software update check and awaited in WaitWorkersWorkCompleted; its
        /// result is stored in _preLoadApplicationBeforeLoginResult.
        /// </summary>
        private BackgroundWorker _workerPreLoadApplicationBeforeLogin = new BackgroundWorker();
        /// <summary>
        /// Started with the login as argument once on-line, login and issuing configuration pass;
        /// its result lands in _preLoadApplicationAfterLoginResult.
        /// </summary>
        private BackgroundWorker _workerPreLoadApplicationAfterLogin = new BackgroundWorker();
        /// <summary>
        /// Written on the worker thread and read by WaitWorkersWorkCompleted only after IsBusy
        /// reports the worker finished.
        /// </summary>
        private ValidationView _preLoadApplicationBeforeLoginResult;
        /// <summary>
        /// A result that is not AllIsOK is returned to the retry loop, which decides from its
        /// fields which steps to run again.
        /// </summary>
        private CashDeskLoadingValidationView _preLoadApplicationAfterLoginResult;

        /// <summary>
        /// Prepares the splash settings and wires each worker to its DoWork handler. The workers
        /// neither report progress nor support cancellation: they run to completion and are waited
        /// on by polling IsBusy.
        /// </summary>
        private CashDeskLoader() {
            this.SplashScreenManager = new SplashScreenManager();
            this.SplashScreenManager.WaitingControl = DisplayedWaitingControlEnum.AbortableTask;
            UpdateSplaschScreenManagerFromServices();
            this.ApplicationMustRestart = false;
            this._workerPreLoadCrystalReports.WorkerSupportsCancellation = false;
            this._workerPreLoadCrystalReports.WorkerReportsProgress = false;
            this._workerPreLoadCrystalReports.DoWork += new DoWorkEventHandler(_workerPreLoadCrystalReports_DoWork);
            this._workerPreLoadApplicationBeforeLogin.WorkerSupportsCancellation = false;
            this._workerPreLoadApplicationBeforeLogin.WorkerReportsProgress = false;
            this._workerPreLoadApplicationBeforeLogin.DoWork += new DoWorkEventHandler(_workerPreLoadApplicationBeforeLogin_DoWork);
            this._workerPreLoadApplicationAfterLogin.WorkerSupportsCancellation = false;
            this._workerPreLoadApplicationAfterLogin.WorkerReportsProgress = false;
            this._workerPreLoadApplicationAfterLogin.DoWork += new DoWorkEventHandler(_workerPreLoadApplicationAfterLogin_DoWork);
        }

        /// <summary>
        /// Releases the shared Splasher and the splash settings; RunApplication and
        /// Form_VisibleChanged release the same objects on their own paths.
        /// </summary>
        public void Dispose() {
            Splasher.MyInstance.Dispose();
            this.SplashScreenManager.Dispose();
        }

        public void UpdateSplaschScreenManagerFromServices() {
            // GetEntryAssembly gives the executable that started the process rather than this
            // library, so the fallbacks describe the running program.
            System.Reflection.Assembly mainExecutingAssembly = System.Reflection.Assembly.GetEntryAssembly();
            this.SplashScreenManager.ApplicationCopyright = ApplicationServiceManager.MyInstance.GetApplicationCopyright();
            if (string.IsNullOrEmpty(this.SplashScreenManager.ApplicationCopyright)) {
                this.SplashScreenManager.ApplicationCopyright = ((System.Reflection.AssemblyCopyrightAttribute)mainExecutingAssembly.GetCustomAttributes(typeof(System.Reflection.AssemblyCopyrightAttribute), false)[0]).Copyright;
            }
            // The previous icon is disposed before it is replaced, because this method runs both
            // in the constructor and again at the start of RunApplication.
            if (this.SplashScreenManager.ApplicationIcon != null) {
                this.SplashScreenManager.ApplicationIcon.Dispose();
            }
            this.SplashScreenManager.ApplicationIcon = ApplicationServiceManager.MyInstance.GetApplicationIcon();
            if (this.SplashScreenManager.ApplicationLogo != null) {
                this.SplashScreenManager.ApplicationLogo.Dispose();
            }
            this.SplashScreenManager.ApplicationLogo = ApplicationServiceManager.MyInstance.GetApplicationLogoBig();
            this.SplashScreenManager.ApplicationName = ApplicationServiceManager.MyInstance.GetApplicationName();
            if (string.IsNullOrEmpty(this.SplashScreenManager.ApplicationName)) {
                this.SplashScreenManager.ApplicationName = ((System.Reflection.AssemblyTitleAttribute)mainExecutingAssembly.GetCustomAttributes(typeof(System.Reflection.AssemblyTitleAttribute), false)[0]).Title;
            }
            this.SplashScreenManager.ApplicationVersion = ApplicationServiceManager.MyInstance.GetApplicationVersion();
            if (string.IsNullOrEmpty(this.SplashScreenManager.ApplicationVersion)) {
                this.SplashScreenManager.ApplicationVersion = mainExecutingAssembly.GetName().Version.ToString();
            }
            if (this.SplashScreenManager.SplashIcon != null) {
                this.SplashScreenManager.SplashIcon.Dispose();
            }
            // The splash icon is the same Icon instance as ApplicationIcon, not a separate copy.
            this.SplashScreenManager.SplashIcon = this.SplashScreenManager.ApplicationIcon;
            this.SplashScreenManager.SplashTitle = ApplicationServiceManager.MyInstance.GetApplicationTitle();
            // Fallback title is "Company - Name", for example company "X" and name "Y" give "X -
            // Y"; with an empty company only "Y" remains, because the separator is added only when
            // the company text has characters.
            if (string.IsNullOrEmpty(this.SplashScreenManager.SplashTitle)) {
                this.SplashScreenManager.SplashTitle = ((System.Reflection.AssemblyCompanyAttribute)mainExecutingAssembly.GetCustomAttributes(typeof(System.Reflection.AssemblyCompanyAttribute), false)[0]).Company;
                if (this.SplashScreenManager.SplashTitle.Length > 0) {
                    this.SplashScreenManager.SplashTitle += " - ";
                }
                this.SplashScreenManager.SplashTitle += this.SplashScreenManager.ApplicationName;
            }
            // Falls back to ApplicationCopyright, which has already been resolved above, so the
            // resolution order matters.
            this.SplashScreenManager.CopyrightText = ApplicationServiceManager.MyInstance.GetCopyrightText();
            if (string.IsNullOrEmpty(this.SplashScreenManager.CopyrightText)) {
                this.SplashScreenManager.CopyrightText = this.SplashScreenManager.ApplicationCopyright;
            }
        }

        /// <summary>
        /// Runs the whole startup and then the main window loop on the calling thread. Every path
        /// that asks for exit simply returns, and the finally block still writes the leaving trace.
        /// </summary>
        public void RunApplication() {

            if (this.Disposed) {
                throw new ObjectDisposedException(this.GetType().Name);
            }
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {
                
                // Application data is read again here, so values changed since the constructor ran
                // appear on the splash.
                this.UpdateSplaschScreenManagerFromServices();
                this.SplasherStart(ProgressEnum.ApplicationIsStarting_0);

                this.SplasherStart(ProgressEnum.HandleSoftwareUpdate_100);
                // The report preload runs synchronously on this thread and returns only after its
                // hidden form closes, so it finishes before the update check begins.
                this._workerPreLoadCrystalReports_DoWork(this._workerPreLoadCrystalReports, new DoWorkEventArgs(null));
                // The before-login preload starts here and overlaps the software update, on-line
                // configuration and login steps; its result is collected only at WaitForWorkers.
                this._workerPreLoadApplicationBeforeLogin.RunWorkerAsync();
                bool applicationExitIsNeeded;
                // An exit request from the update step, such as a completed software update, ends
                // the method before any configuration is read.
                this.HandleSoftwareUpdate(this.SplashScreenManager.SplashTitle, out applicationExitIsNeeded);
                if (applicationExitIsNeeded) {
                    return;
                }
                // Kept across retries so the login step can be skipped on later passes once a
                // login exists.
                LoginView login = null;
                // Starts at 0 so the loop body runs at least once; on the first pass (count 1)
                // every step runs regardless of earlier results.
                int tentativeCount = 0;
                // Holds the last non-null view returned by a step. Its per-step fields decide
                // which steps run again on the next pass, and a null value means the steps so far
                // succeeded.
                CashDeskLoadingValidationView validation = null;

                // Repeats while the latest view is not AllIsOK. A null view after the first pass
                // ends the loop, so a step that returns null counts as success.
                while (tentativeCount == 0 || (validation != null && !validation.AllIsOK)) {

                    tentativeCount++;
                    // On a retry the failure message is shown with OK and Cancel; Cancel leaves
                    // the application, OK reruns the failing steps. A failing view with an empty
                    // message retries without asking.
                    if (validation != null && !validation.AllIsOK && !string.IsNullOrEmpty(validation.Message)) {
                        Splasher.MyInstance.Stop();
                        StandardMessageBoxButtons answer =
                            StandardMessageBox.Show(validation.Message, this.SplashScreenManager.SplashTitle,
                                                    StandardMessageBoxButtons.OKCancel, StandardMessageBoxIcon.Exclamation);
                        if (answer == StandardMessageBoxButtons.Cancel) {
                            return;
                        }
                    }

                    this.SplasherStart(ProgressEnum.HandleOnLineConfiguration_200);
                    // The on-line step runs on the first pass or when the previous view reports an
                    // on-line configuration problem; otherwise the previous view is kept as is.
                    if (tentativeCount == 1 || 
                        (validation != null && validation.OnLineConfigurationValidation != OnLineConfigurationValidationValueEnum.Ok_0)) {
                            validation = this.HandleOnLineConfiguration(
                                (validation != null)? validation.OnLineConfigurationValidation : OnLineConfigurationValidationValueEnum.Ok_0,
                                this.SplashScreenManager.SplashTitle, out applicationExitIsNeeded);
                    }
                    // The flag keeps its earlier false value when the step above is skipped,
                    // because every earlier true value has already returned.
                    if (applicationExitIsNeeded) {
                        return;
                    }
                    // Login runs only when on-line configuration is fine; otherwise the pass ends
                    // here and the loop retries with the on-line result.
                    if (validation == null || validation.OnLineConfigurationValidation == OnLineConfigurationValidationValueEnum.Ok_0) {
                        this.SplasherStart(ProgressEnum.HandleLogin_300);
                        // Login also reruns when no login has been obtained yet, for example when
                        // an earlier pass stopped before the login step.
                        if (tentativeCount == 1 || login == null ||
                            (validation != null && validation.LoginValidation != LoginValidationValueEnum.Ok_0)) {
                                validation = this.HandleLogin(
                                    (validation != null)? validation.LoginValidation : LoginValidationValueEnum.Ok_0,
                                    this.SplashScreenManager.SplashTitle, out login, out applicationExitIsNeeded);
                        }
                        if (applicationExitIsNeeded) {
                            return;
                        }
                        // The issuing step needs both the on-line and the login results to be Ok_0
                        // in the latest view, or a null view.
                        if (validation == null ||
                            (validation.OnLineConfigurationValidation == OnLineConfigurationValidationValueEnum.Ok_0 &&
                             validation.LoginValidation == LoginValidationValueEnum.Ok_0)) {

                            this.SplasherStart(ProgressEnum.HandleIssuingConfiguration_400);
                            // On retries issuing configuration is handled again only when the view
                            // flags an issuing problem.
                            if (tentativeCount == 1 ||
                                (validation != null && validation.IssuingConfigurationValidation != IssuingConfigurationValidationValueEnum.Ok_0)) {
                                    validation = this.HandleIssuingConfiguration(
                                        (validation != null)? validation.IssuingConfigurationValidation : IssuingConfigurationValidationValueEnum.Ok_0,
                                        this.SplashScreenManager.SplashTitle, out applicationExitIsNeeded);
                            }
                            if (applicationExitIsNeeded) {
                                return;
                            }
                            // With these three checks passed, the after-login preload starts on
                            // its worker and, in normal login mode, firmware and peripherals are
                            // handled while it runs.
                            if (validation == null ||
                                (validation.OnLineConfigurationValidation == OnLineConfigurationValidationValueEnum.Ok_0 && 
                                 validation.LoginValidation == LoginValidationValueEnum.Ok_0 && 
                                 validation.IssuingConfigurationValidation == IssuingConfigurationValidationValueEnum.Ok_0)) {

                                //Pre-load treatments in other thread
                                this._workerPreLoadApplicationAfterLogin.RunWorkerAsync(login);

                                //LoginMode.Adjustment should not consider peripherals and firmware
                                if (login != null && login.LoginMode == LoginModeEnum.Normal) { //To avoid accidental firmware damaging during adjustement procedures
                                    this.SplasherStart(ProgressEnum.HandleFirmwaresUpdate_600);
                                    // Firmware is handled before the payment terminal, fiscal
                                    // device and customer display, each of which retries its own
                                    // initialization until it succeeds or the user cancels.
                                    this.HandleFirmwaresUpdate(this.SplashScreenManager.SplashTitle, login);
                                    this.SplasherStart(ProgressEnum.HandlePaymentTerminal_700);
                                    this.HandlePaymentTerminal(this.SplashScreenManager.SplashTitle, login);
                                    this.SplasherStart(ProgressEnum.HandleFiscalDevice_800);
                                    this.HandleFiscalDevice(this.SplashScreenManager.SplashTitle, login);
                                    this.SplasherStart(ProgressEnum.HandleCustomerDisplay_900);
                                    this.HandleCustomerDisplay(this.SplashScreenManager.SplashTitle, login);
                                }

                                // Both preload workers are awaited here; a failing after-login
                                // result returns as the view and drives another pass of the loop.
                                this.SplasherStart(ProgressEnum.WaitForWorkers_1000);
                                // A non-null result means the after-login preload failed, and the
                                // loop repeats; null ends the retry loop.
                                validation = this.WaitWorkersWorkCompleted(this.SplashScreenManager.SplashTitle, out applicationExitIsNeeded);
                                if (applicationExitIsNeeded) {
                                    return;
                                }

                            }
                        }
                    }
                }
                // Field rather than local because HandleShift writes it through an out argument
                // and Form_VisibleChanged reads it while the main window is shown.
                this._stayInApplication = true;
                // Each pass opens a shift and a window; the loop repeats only when HandleShift
                // asks to stay and, for the cash desk window, no restart was requested.
                while (this._stayInApplication) {
                    // Cleared first so that any return path inside the pass ends the loop unless
                    // HandleShift sets it again.
                    this._stayInApplication = false;

                    this.SplasherStart(ProgressEnum.HandleShift_1100);
                    ShiftView shift = null;
                    // HandleShift returns the shift to open, whether to come back after this
                    // window closes, and whether startup must stop.
                    this.HandleShift(this.SplashScreenManager.SplashTitle, login, out shift, out this._stayInApplication, out applicationExitIsNeeded);
                    if (applicationExitIsNeeded) {
                        return;
                    }

                    this.SplasherStart(ProgressEnum.OpeningCashDeskWindow_1200);
                    // Semi-payment logins get the reports window with a daily action context
                    // instead of the cash desk window.
                    if (login.LoginMode == LoginModeEnum.SemiPayment) {
                        using (ReportsWindowManager windowManager = new ReportsWindowManager(new Context(login, shift, null, null), ReportTypeEnum.DailyAction))
                        using (CashDeskPresentationLayer.FormReports form = new CashDeskPresentationLayer.FormReports(windowManager)) {
                            // CreateControl builds the form before the handler is attached and
                            // Application.Run shows it, so VisibleChanged fires when the form
                            // appears and the splash can be stopped.
                            form.CreateControl();
                            form.VisibleChanged += new EventHandler(this.Form_VisibleChanged);
                            // Moves the splash to 100 percent just before the window takes over
                            // the message loop.
                            this.SplasherStart(ProgressEnum.XXEnd_1300);
                            // Blocks until the form closes; Application.Run starts a message loop
                            // for this form and returns when the form closes.
                            System.Windows.Forms.Application.Run(form);
                            // Lets pending messages from the closed form be handled before the
                            // handler is detached and the form disposed.
                            System.Windows.Forms.Application.DoEvents();
                            form.VisibleChanged -= new EventHandler(this.Form_VisibleChanged);
                        }
                    }
                    else {
                        // The window manager is kept outside the form's using block so its restart
                        // flag can still be read after the form has been disposed.
                        using (CashDeskWindowManager windowManager = new CashDeskWindowManager(login, shift)) {
                            using (CashDeskPresentationLayer.FormCashDesk form = new CashDeskPresentationLayer.FormCashDesk(windowManager)) {
                                form.CreateControl();
                                form.VisibleChanged += new EventHandler(this.Form_VisibleChanged);
                                this.SplasherStart(ProgressEnum.XXEnd_1300);
                                System.Windows.Forms.Application.Run(form);
                                System.Windows.Forms.Application.DoEvents();
                                form.VisibleChanged -= new EventHandler(this.Form_VisibleChanged);
                            }
                            // Reading the flag here publishes the main window's restart request
                            // through ApplicationMustRestart once RunApplication returns.
                            this.ApplicationMustRestart = windowManager.ApplicationMustRestart;
                            // A restart request stops the shift loop even when HandleShift asked
                            // to stay.
                            this._stayInApplication = this._stayInApplication && !windowManager.ApplicationMustRestart;
                        }
                    }
                }
                
               // Splash resources are released once the last window closes, after the shift loop
               // ends.
               Splasher.MyInstance.Dispose();
               this.SplashScreenManager.Dispose();

                } finally {
                    // Leaving is traced on every path, including the early returns for exit
                    // requests.
                    if (TraceHelper.UseMethodCallTracking) {
                        TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }
        }

        #region Preload methods

        /// <summary>
        /// Preloads heavy Crystal Reports stuffs.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _workerPreLoadCrystalReports_DoWork(object sender, DoWorkEventArgs e) {
            //Form must not be visible to do not bring foreground
            //Form must however execute load events that preload !!!
            try {
                // A one-row blank data set is bound to a blank report so the report engine loads
                // before any real report is opened.
                using (Torvozo.CashDeskApplication.Reports.DataSetForBlankReport ds = new Torvozo.CashDeskApplication.Reports.DataSetForBlankReport()) {
                    ds.BlankTable.AddBlankTableRow("myId", "myStringRepresentation");
                    using (CrystalDecisions.CrystalReports.Engine.ReportDocument report = new Torvozo.CashDeskApplication.Reports.BlankReport()) {
                        report.SetDataSource(ds);
                        using (CashDeskPresentationLayer.ReportsWindowManager windowManager1 = new CashDeskPresentationLayer.ReportsWindowManager()) {
                            windowManager1.WindowState = System.Windows.Forms.FormWindowState.Normal;
                            windowManager1.Report = report;
                            using (CashDeskPresentationLayer.FormReports form = new CashDeskPresentationLayer.FormReports(windowManager1)) {
                                // Manual start position with a 1 by 1 size placed at -100,-100 and
                                // no taskbar button keeps the form out of sight while its load
                                // events still run.
                                form.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
                                form.Location = new System.Drawing.Point(-100, -100);
                                form.Size = new System.Drawing.Size(1, 1);
                                form.ShowInTaskbar = false;
                                // The Shown handler does the export and closes the form; it is
                                // detached again after the message loop ends.
                                form.Shown += new EventHandler(this.FormReports_Shown);
                                // Runs a message loop just for this hidden form, returning when
                                // FormReports_Shown closes it.
                                System.Windows.Forms.Application.Run(form);
                                form.Shown -= new EventHandler(this.FormReports_Shown);
                            }
                        }
                        // Closes the report document explicitly before it is disposed.
                        report.Close();
                    }
                }
            }
            catch (Exception exc) {
                // Any failure is only traced, so startup continues without the preload.
                TraceHelper.WriteException(exc);
            }
        }
        /// <summary>
        /// Exports the loaded report to a temporary file and deletes it, then closes the form,
        /// which ends the Application.Run loop in the preload method.
        /// </summary>
        private void FormReports_Shown(object sender, EventArgs e) {
            CashDeskPresentationLayer.FormReports form = (CashDeskPresentationLayer.FormReports)sender;
            // Path.GetTempFileName creates an empty file under a unique name, which the export
            // then writes to.
            string localFilePath = Path.GetTempFileName();
            // Short pauses before the export and before the delete give the report and the file
            // system 100 ms each.
            System.Threading.Thread.Sleep(100);
            form.Manager.Report.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.CrystalReport, localFilePath);
            System.Threading.Thread.Sleep(100);
            File.Delete(localFilePath);
            // Closing the form from its own Shown handler ends the preload as soon as the export
            // is done.
            form.Close();
        }

        /// <summary>
        /// Preload application data before login works in a dedicated thread. Invoke it when needed by this._workerPreLoadApplicationBeforeLogin.RunWorkerAsync().
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _workerPreLoadApplicationBeforeLogin_DoWork(object sender, DoWorkEventArgs e) {
            // Runs on the worker thread; the result is read later by WaitWorkersWorkCompleted once
            // the worker is no longer busy.
            this._preLoadApplicationBeforeLoginResult = LoginServiceManager.MyInstance.PreloadCashDeskBeforeLogin();
        }

        /// <summary>
        /// Preload application data after login works in a dedicated thread. Invoke it when needed by this._workerPreLoadApplicationAfterLogin.RunWorkerAsync().
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _workerPreLoadApplicationAfterLogin_DoWork(object sender, DoWorkEventArgs e) {
            // The argument is passed to the service only when it is a LoginView; any other
            // argument, including none, sends null.
            this._preLoadApplicationAfterLoginResult = LoginServiceManager.MyInstance.PreloadCashDeskAfterLogin((e.Argument is LoginView)? (LoginView) e.Argument : null);
        }

        #endregion Preload methods

        #region Sub methods to split up RunApplication

        /// <summary>
        /// Offers a pending software update and returns through the out flag whether the
        /// application must stop. Yes exits after a successful update; No exits when the service
        /// refuses to continue without updating.
        /// </summary>
        private void HandleSoftwareUpdate(string applicationTitle, out bool applicationExitIsNeeded) {

            applicationExitIsNeeded = false;
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {

                // A null view or a false Value means no update is available, and the method
                // returns with the flag still false.
                ValidationView validationView = ApplicationServiceManager.MyInstance.IsApplicationSoftwareUpdateAvailable();
                this.SplasherStart(ProgressEnum.HandleSoftwareUpdate_120);
                // The splash is stopped so the Yes/No question is not hidden behind it.
                if (validationView != null && validationView.Value) {
                    Splasher.MyInstance.Stop();
                    StandardMessageBoxButtons answer = StandardMessageBox.Show(FindMessage(LocalizationEnum.SoftwareUpdateAvailable), applicationTitle, StandardMessageBoxButtons.YesNo, StandardMessageBoxIcon.Question);
                    this.SplasherStart(ProgressEnum.HandleSoftwareUpdate_140);
                    if (answer == StandardMessageBoxButtons.Yes) {
                        // After Yes the update runs, and its message, if any, is shown with an
                        // information icon on success or an exclamation icon on failure.
                        validationView = ApplicationServiceManager.MyInstance.UpdateApplicationSoftware();
                        if (validationView != null && !string.IsNullOrEmpty(validationView.Message)) {
                            Splasher.MyInstance.Stop();
                            StandardMessageBox.Show(validationView.Message, applicationTitle, StandardMessageBoxButtons.OK, (validationView.Value)? StandardMessageBoxIcon.Information : StandardMessageBoxIcon.Exclamation);
                        }
                        // A successful update requests exit; a failed one continues startup with
                        // the current software.
                        applicationExitIsNeeded = (validationView != null && validationView.Value);
                        if (applicationExitIsNeeded) {
                            return;
                        }
                        this.SplasherStart(ProgressEnum.HandleSoftwareUpdate_160);
                    } else {
                        // After No the service decides whether startup may continue without
                        // updating.
                        validationView = ApplicationServiceManager.MyInstance.DoNotUpdateApplicationSoftware();
                        if (validationView != null && !string.IsNullOrEmpty(validationView.Message)) {
                            Splasher.MyInstance.Stop();
                            StandardMessageBox.Show(validationView.Message, applicationTitle, StandardMessageBoxButtons.OK, (!validationView.Value)? StandardMessageBoxIcon.Exclamation : StandardMessageBoxIcon.Information);
                        }
                        // Here the rule is reversed: a false Value stops the application, a true
                        // or null view lets it continue.
                        applicationExitIsNeeded = (validationView != null && !validationView.Value);
                        if (applicationExitIsNeeded) {
                            return;
                        }
                        this.SplasherStart(ProgressEnum.HandleSoftwareUpdate_160);
                    }
                    this.SplasherStart(ProgressEnum.HandleSoftwareUpdate_180);
                }

            }

            finally {
                if (TraceHelper.UseMethodCallTracking) {
                    TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// Loads and validates the on-line configuration, lets the user correct it in a dialog when
        /// it fails, and then applies it. Returns the apply result when it is not AllIsOK and null
        /// otherwise; exit is requested on Cancel or when a restart is needed.
        /// </summary>
        private CashDeskLoadingValidationView HandleOnLineConfiguration(OnLineConfigurationValidationValueEnum onLineConfigurationValidation, string applicationTitle, out bool applicationExitIsNeeded) {

            applicationExitIsNeeded = false;
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {

                // Services are fetched even when the configuration is null, since the two are
                // checked separately below.
                OnLineConfigurationView onLineConfiguration = OnLineServiceManager.MyInstance.GetOnLineConfiguration();
                OnLineServiceView[] onLineServices = OnLineServiceManager.MyInstance.GetOnLineServices(onLineConfiguration);
                // With neither a configuration nor services there is nothing to validate or apply,
                // and null tells the caller the step passed.
                if (onLineConfiguration == null && onLineServices == null) {
                    return null;
                }
                OnLineConfigurationValidationView validation = null;
                // Validation runs only for an existing configuration; with a null configuration
                // the dialog is opened directly.
                if (onLineConfiguration != null) {
                    validation = OnLineServiceManager.MyInstance.ValidateOnLineConfiguration(onLineConfiguration, onLineServices);
                }
                // The dialog opens when the configuration is missing or its validation is anything
                // other than Ok_0; a null validation of an existing configuration applies it
                // without a dialog.
                if (onLineConfiguration == null || (validation != null && validation.Value != OnLineConfigurationValidationValueEnum.Ok_0)) {

                    // A warning with a message is first shown as OK/Cancel; Cancel exits, OK
                    // continues into the configuration dialog.
                    if (validation != null && validation.Value == OnLineConfigurationValidationValueEnum.Warning_1 && !string.IsNullOrEmpty(validation.Message)) {
                        Splasher.MyInstance.Stop();
                        StandardMessageBoxButtons answer =
                            StandardMessageBox.Show(validation.Message, applicationTitle,
                                                    StandardMessageBoxButtons.OKCancel, StandardMessageBoxIcon.Exclamation);
                        if (answer == StandardMessageBoxButtons.Cancel) {
                            applicationExitIsNeeded = true;
                            return null;
                        }
                    }

                    // The manager is created with the current configuration, which may be null.
                    using (OnLineConfigurationWindowManager windowManager = new OnLineConfigurationWindowManager(onLineConfiguration, true)) {
                        if (validation != null) {
                            // The failing validation code chooses which field gets focus when the
                            // dialog opens, so the user lands on the wrong value. Codes not listed
                            // leave the default focus.
                            switch (validation.Value) {
                                case OnLineConfigurationValidationValueEnum.WrongOnLineReportAddress_14:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.OnlineDeviceSetting;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineReportPassword_16:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.ReportPassword;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineReportSocketNumber_15:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.ReportSocketNumber;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineReportTimeOut_10:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.ReportTimeOut;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineReportUrl_9:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.ReportUrlString;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineReportUserName_13:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.ReportUserName;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineReportWebMethod_12:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.ReportWebMethod;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineTimeSerieAddress_17:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.ReportOnlineDeviceSetting;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineLogOnAddress_4:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.LogOnOnlineDeviceSetting;
                                    break;
                                // A warning is focused on the same field as a wrong number series
                                // web service domain.
                                case OnLineConfigurationValidationValueEnum.Warning_1:
                                case OnLineConfigurationValidationValueEnum.WrongOnLineNumSerieWebServiceDomain_3:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.GetNumSerieWebServiceDomain;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineTimeSerieWebServiceDomain_7:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.WebServiceDomain;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineNumSerieWebMethod_6:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.GetNumSerieWebMethod;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongKeyLoginOnLineLogOnCredentialFilename_8:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.CredentialFilename;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineLogOnUserName_11:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.LogOnUserName;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineLogOnWebServiceDomain_2:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.LogOnWebServiceDomain;
                                    break;
                                case OnLineConfigurationValidationValueEnum.WrongOnLineLogOnProtocol_5:
                                    windowManager.FocusedControl = Controls4OnLineConfigurationWindowEnum.LogOnProtocol;
                                    break;
                                default:
                                    break;
                            }
                        }
                        // The form runs its own message loop; when it closes, the dialog result
                        // decides whether startup continues.
                        using (CashDeskPresentationLayer.FormOnLineConfiguration form = new CashDeskPresentationLayer.FormOnLineConfiguration(windowManager)) {
                            form.CreateControl();
                            form.VisibleChanged += new EventHandler(this.Form_VisibleChanged);
                            System.Windows.Forms.Application.Run(form);
                            System.Windows.Forms.Application.DoEvents();
                            form.VisibleChanged -= new EventHandler(this.Form_VisibleChanged);
                            
                            // Cancel stops the splash and asks the caller to exit without applying
                            // anything.
                            if (windowManager.DialogResult == DialogResult.Cancel) {
                                Splasher.MyInstance.Stop();
                                applicationExitIsNeeded = true;
                                return null;
                            }
                            this.SplasherStart(ProgressEnum.HandleOnLineConfiguration_220);
                            // The corrected configuration and services from the dialog replace the
                            // ones read before, and are the ones applied below.
                            onLineConfiguration = windowManager.GetUpdatedOnLineConfigurationView();
                            onLineServices = windowManager.GetUpdatedOnLineServiceViews();
                        }
                    }

                }

                // Apply errors go back to RunApplication, whose retry loop shows the message and
                // runs this step again.
                CashDeskLoadingValidationView validationResult = OnLineServiceManager.MyInstance.SetOnLineConfiguration(onLineConfiguration, onLineServices);
                if (validationResult != null && !validationResult.AllIsOK) {
                    return validationResult;
                }
                this.SplasherStart(ProgressEnum.HandleOnLineConfiguration_240);
                // A message here is shown with OK/Cancel before the restart decision; Cancel
                // always exits.
                ValidationView restartNeeded = OnLineServiceManager.MyInstance.IsRestartNeededAfterSetOnLineConfiguration();
                if (restartNeeded != null && !string.IsNullOrEmpty(restartNeeded.Message)) {
                    Splasher.MyInstance.Stop();
                    StandardMessageBoxButtons answer =
                        StandardMessageBox.Show(restartNeeded.Message, applicationTitle,
                                                StandardMessageBoxButtons.OKCancel,
                                                (restartNeeded.Value)? StandardMessageBoxIcon.Information : StandardMessageBoxIcon.Exclamation);
                    if (answer == StandardMessageBoxButtons.Cancel) {
                        applicationExitIsNeeded = true;
                        return null;
                    }
                }
                // A restart is needed when Value is true, and startup stops even after OK; a false
                // or null view continues.
                applicationExitIsNeeded = (restartNeeded != null && restartNeeded.Value);
                if (applicationExitIsNeeded) {
                    return null;
                }
                this.SplasherStart(ProgressEnum.HandleOnLineConfiguration_250);

            }

            finally {
                if (TraceHelper.UseMethodCallTracking) {
                    TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }
            // Reached after a full success and also when the configuration was null with no
            // dialog, so the caller treats null as passed.
            return null;
        }

        /// <summary>
        /// Obtains a login from a key login, an automatic logon or the login dialog, validates it,
        /// sets the UI culture and registers it with the login service. Returns SetLogin's result
        /// when it is not AllIsOK; a missing login or a Cancel anywhere requests exit.
        /// </summary>
        private CashDeskLoadingValidationView HandleLogin(LoginValidationValueEnum loginValidation, string applicationTitle, out LoginView login, out bool applicationExitIsNeeded) {
            
            applicationExitIsNeeded = false;
            login = null;
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {

                OnLineConfigurationView onLineConfiguration = OnLineServiceManager.MyInstance.GetOnLineConfiguration();
                //If key login is used, try to reload its parameters up to three tentatives
                if (onLineConfiguration != null && onLineConfiguration.UseKeyLogin) {
                    // Up to three attempts are made to read the key login parameters; each failure
                    // with a message lets the user cancel or try again.
                    for (int i = 0; i < 3; i++) {
                        ValidationView validation = LoginServiceManager.MyInstance.RetrieveKeyLoginParameters();
                        // On success the optional message is shown with OK/Cancel, the key login
                        // is fetched and the loop ends.
                        if (validation != null && validation.Value) {
                            if (validation != null && !string.IsNullOrEmpty(validation.Message)) {
                                Splasher.MyInstance.Stop();
                                StandardMessageBoxButtons answer =
                                    StandardMessageBox.Show(validation.Message, applicationTitle,
                                                            StandardMessageBoxButtons.OKCancel,
                                                            (validation.Value) ? StandardMessageBoxIcon.Information : StandardMessageBoxIcon.Exclamation);
                                if (answer == StandardMessageBoxButtons.Cancel) {
                                    applicationExitIsNeeded = true;
                                    return null;
                                }
                            }
                            this.SplasherStart(ProgressEnum.HandleLogin_330);
                            login = LoginServiceManager.MyInstance.GetKeyLogin();
                            break;
                        } else {
                            // A failed attempt with a message asks OK/Cancel; OK leads to the next
                            // attempt, and after the third one login is still null, so the login
                            // dialog opens.
                            if (validation != null && !string.IsNullOrEmpty(validation.Message)) {
                                Splasher.MyInstance.Stop();
                                StandardMessageBoxButtons answer =
                                    StandardMessageBox.Show(validation.Message, applicationTitle,
                                                            StandardMessageBoxButtons.OKCancel,
                                                            (validation.Value) ? StandardMessageBoxIcon.Information : StandardMessageBoxIcon.Exclamation);
                                if (answer == StandardMessageBoxButtons.Cancel) {
                                    applicationExitIsNeeded = true;
                                    return null;
                                }
                            }
                            this.SplasherStart(ProgressEnum.HandleLogin_350);
                        }
                    }
                } else {
                    // Without key login the automatic logon supplies the login, which may be null.
                    login = LoginServiceManager.MyInstance.GetAutoLogon();
                }
                LoginValidationView validationResult = null;
                // Only an existing login is validated; a null login goes straight to the dialog.
                if (login != null) {
                    validationResult = LoginServiceManager.MyInstance.ValidateLogin(login);
                }

                // The dialog opens for a missing or invalid login; a login with no validation
                // result is accepted as it is.
                if (login == null || (validationResult != null && validationResult.Value != LoginValidationValueEnum.Ok_0)) {
                    // The current login, possibly null, is given to the dialog for both of its
                    // login arguments.
                    using (LoginWindowManager windowManager = new LoginWindowManager(login, login, LoginWindowManager.LoginWindowManagerUsageEnum.NormalLogin)) {
                        if (validationResult != null) {
                            switch (validationResult.Value) {
                                case LoginValidationValueEnum.WrongOnLineCashKeyConf_3:
                                    windowManager.FocusedControl = Controls4LoginWindowEnum.KeyConf;
                                    break;
                                case LoginValidationValueEnum.WrongOnLineCashPassword_4:
                                    windowManager.FocusedControl = Controls4LoginWindowEnum.Pswd;
                                    break;
                                case LoginValidationValueEnum.WrongOnLineCashBarcode_5:
                                    windowManager.FocusedControl = Controls4LoginWindowEnum.Barcode;
                                    break;
                                case LoginValidationValueEnum.WrongOnLineCashMifareBadgeCode_2:
                                    windowManager.FocusedControl = Controls4LoginWindowEnum.Badge;
                                    break;
                                // Any other failure code puts focus on the key field; when there
                                // is no validation result the default focus is kept.
                                default:
                                    windowManager.FocusedControl = Controls4LoginWindowEnum.Key;
                                    break;
                            }
                        }
                        using (CashDeskPresentationLayer.FormLogin form = new CashDeskPresentationLayer.FormLogin(windowManager)) {
                            form.CreateControl();
                            form.VisibleChanged += new EventHandler(this.Form_VisibleChanged);
                            System.Windows.Forms.Application.Run(form);
                            System.Windows.Forms.Application.DoEvents();
                            form.VisibleChanged -= new EventHandler(this.Form_VisibleChanged);

                            // Cancel in the login dialog stops startup.
                            if (windowManager.DialogResult == DialogResult.Cancel) {
                                Splasher.MyInstance.Stop();
                                applicationExitIsNeeded = true;
                                return null;
                            }
                            this.SplasherStart(ProgressEnum.HandleLogin_360);
                            // The login validated by the dialog replaces the earlier one and may
                            // still be null.
                            login = windowManager.ValidatedLogin;
                        }
                    }
                }

                // Still no login after all attempts: an error is shown and startup stops.
                if (login == null) {
                    Splasher.MyInstance.Stop();
                    StandardMessageBox.Show(FindMessage(LocalizationEnum.ErrorLogin), applicationTitle, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation);
                    applicationExitIsNeeded = true;
                    return null;
                }

                // When the login's culture is known, the current thread's UI culture is switched
                // to it, and the firmware update thread later copies this culture.
                CultureView culture = LoginServiceManager.MyInstance.GetCulture(login, login.CultureId);
                if (culture != null) {
                    Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfoByIetfLanguageTag(culture.IetfLanguageTag);
                }
                this.SplasherStart(ProgressEnum.HandleLogin_380);
                // Registration errors go back to the retry loop in RunApplication, which may rerun
                // this step.
                CashDeskLoadingValidationView validationResult2 = LoginServiceManager.MyInstance.SetLogin(login);
                if (validationResult2 != null && !validationResult2.AllIsOK) {
                    return validationResult2;
                }
                this.SplasherStart(ProgressEnum.HandleLogin_390);

            }

            finally {
                if (TraceHelper.UseMethodCallTracking) {
                    TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }
            // Null here means the login was obtained and registered without problems.
            return null;
        }

        /// <summary>
        /// Loads and validates the issuing configuration, opens the configuration dialog when it is
        /// missing or invalid, then applies it. Returns the apply result when it is not AllIsOK,
        /// otherwise null; Cancel in the dialog requests exit.
        /// </summary>
        private CashDeskLoadingValidationView HandleIssuingConfiguration(IssuingConfigurationValidationValueEnum issuingConfigurationValidation, string applicationTitle, out bool applicationExitIsNeeded) {

            applicationExitIsNeeded = false;
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {

                IssuingConfigurationView issuingConfiguration = IssuingServiceManager.MyInstance.GetIssuingConfiguration();
                IssuingConfigurationValidationView validation = null;
                if (issuingConfiguration != null) {
                    validation = IssuingServiceManager.MyInstance.ValidateIssuingConfiguration(issuingConfiguration);
                }
                // A missing configuration or any validation value other than Ok_0 opens the
                // dialog; a null validation of an existing configuration is applied directly.
                if (issuingConfiguration == null || (validation != null && validation.Value != IssuingConfigurationValidationValueEnum.Ok_0)) {
                    // The manager is created with the current configuration, which may be null,
                    // true and an empty string.
                    using (IssuingConfigurationWindowManager windowManager = new IssuingConfigurationWindowManager(issuingConfiguration, true, string.Empty)) {
                        if (validation != null) {
                            // The validation code chooses the focused field; codes not listed keep
                            // the default focus.
                            switch (validation.Value) {
                                case IssuingConfigurationValidationValueEnum.WrongReaderId_3:
                                    windowManager.FocusedControl = Controls4IssuingConfigurationWindowEnum.ReaderId;
                                    break;
                                case IssuingConfigurationValidationValueEnum.WrongReaderPassword_5:
                                    windowManager.FocusedControl = Controls4IssuingConfigurationWindowEnum.ReaderPassword;
                                    break;
                                case IssuingConfigurationValidationValueEnum.WrongRegionId_2:
                                    windowManager.FocusedControl = Controls4IssuingConfigurationWindowEnum.RegionId;
                                    break;
                                case IssuingConfigurationValidationValueEnum.WrongRegionPassword_4:
                                    windowManager.FocusedControl = Controls4IssuingConfigurationWindowEnum.RegionPassword;
                                    break;
                                case IssuingConfigurationValidationValueEnum.WrongConnectionProtocol_1:
                                    windowManager.FocusedControl = Controls4IssuingConfigurationWindowEnum.ConnectionProtocol;
                                    break;
                                default:
                                    break;
                            }
                        }
                        using (CashDeskPresentationLayer.FormIssuingConfiguration form = new CashDeskPresentationLayer.FormIssuingConfiguration(windowManager)) {
                            form.CreateControl();
                            form.VisibleChanged += new EventHandler(this.Form_VisibleChanged);
                            System.Windows.Forms.Application.Run(form);
                            System.Windows.Forms.Application.DoEvents();
                            form.VisibleChanged -= new EventHandler(this.Form_VisibleChanged);
                            
                            // Cancel stops the splash and asks the caller to exit before anything
                            // is applied.
                            if (windowManager.DialogResult == DialogResult.Cancel) {
                                Splasher.MyInstance.Stop();
                                applicationExitIsNeeded = true;
                                return null;
                            }
                            this.SplasherStart(ProgressEnum.HandleIssuingConfiguration_450);
                        }
                        // The updated configuration is read after the form is disposed but while
                        // its manager is still alive.
                        issuingConfiguration = windowManager.GetUpdatedIssuingConfigurationView();
                    }
                }
                // A result that is not AllIsOK is returned to the retry loop, which shows its
                // message and reruns this step.
                CashDeskLoadingValidationView validationResult = IssuingServiceManager.MyInstance.SetIssuingConfiguration(issuingConfiguration);
                if (validationResult != null && !validationResult.AllIsOK) {
                    return validationResult;
                }
                this.SplasherStart(ProgressEnum.HandleIssuingConfiguration_470);

            }

            finally {
                if (TraceHelper.UseMethodCallTracking) {
                    TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }
            return null;
        }

        /// <summary>
        /// Initializes the payment terminal, repeating on Retry. Cancel ends the loop and startup
        /// continues without a working terminal, since no exit flag is set.
        /// </summary>
        private void HandlePaymentTerminal(string applicationTitle, LoginView login) {
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {
                ValidationView validationView;
                StandardMessageBoxButtons answer;
                do {
                    validationView = ElectronicPaymentServiceManager.MyInstance.InitPaymentTerminal(login);
                    // A null view counts as success just like a true Value.
                    if (validationView == null || validationView.Value) {
                        break;
                    } else {
                        Splasher.MyInstance.Stop();
                        // The failure message is offered with Retry and Cancel; the splash is
                        // restarted afterwards whichever answer is given.
                        answer = StandardMessageBox.Show(validationView.Message, applicationTitle, MessageBoxButtons.RetryCancel);
                        this.SplasherStart(ProgressEnum.HandlePaymentTerminal_750);
                    }
                } while (answer != StandardMessageBoxButtons.Cancel);

            }

            finally {
                if (TraceHelper.UseMethodCallTracking) {
                    TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// Initializes the fiscal device with its configuration, which is read once and reused on
        /// every retry; Cancel ends the loop without stopping startup.
        /// </summary>
        private void HandleFiscalDevice(string applicationTitle, LoginView login) {
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {
                FiscalDeviceConfigurationView fiscalDeviceConfiguration = FiscalDeviceConfigurationServiceManager.MyInstance.GetFiscalDeviceConfiguration();

                ValidationView validationView;
                StandardMessageBoxButtons answer;
                do {
                    validationView = FiscalDeviceConfigurationServiceManager.MyInstance.InitializeFiscalDevice(login, fiscalDeviceConfiguration);
                    // A null view or a true Value ends the retries; otherwise the user chooses
                    // Retry or Cancel.
                    if (validationView == null || validationView.Value) {
                        break;
                    } else {
                        Splasher.MyInstance.Stop();
                        answer = StandardMessageBox.Show(validationView.Message, applicationTitle, MessageBoxButtons.RetryCancel);
                        this.SplasherStart(ProgressEnum.HandleFiscalDevice_850);
                    }
                } while (answer != StandardMessageBoxButtons.Cancel);

            }

            finally {
                if (TraceHelper.UseMethodCallTracking) {
                    TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// Same retry pattern for the customer display: its configuration is read once,
        /// initialization repeats on Retry, and Cancel continues startup.
        /// </summary>
        private void HandleCustomerDisplay(string applicationTitle, LoginView login) {
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {

                CustomerDisplayConfigurationView customerDisplayConfiguration = CustomerDisplayConfigurationServiceManager.MyInstance.GetCustomerDisplayConfiguration();

                ValidationView validationView;
                StandardMessageBoxButtons answer;
                do {
                    validationView = CustomerDisplayConfigurationServiceManager.MyInstance.InitializeCustomerDisplay(login, customerDisplayConfiguration);
                    // A null view or a true Value ends the retries.
                    if (validationView == null || validationView.Value) {
                        break;
                    } else {
                        Splasher.MyInstance.Stop();
                        answer = StandardMessageBox.Show(validationView.Message, applicationTitle, MessageBoxButtons.RetryCancel);
                        this.SplasherStart(ProgressEnum.HandleCustomerDisplay_950);
                    }
                } while (answer != StandardMessageBoxButtons.Cancel);

            }

            finally {
                if (TraceHelper.UseMethodCallTracking) {
                    TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }
        }

        /// <summary>
        /// Works out the shift to open, either the current one, one chosen by the user in
        /// adjustment or semi-payment mode, or a new one, and then opens it. Sets stayInApplication
        /// when the chosen shift should lead back to this choice after its window closes; any
        /// failure shows a message and requests exit.
        /// </summary>
        private void HandleShift(string applicationTitle, LoginView login, out ShiftView shift, out bool stayInApplication, out bool applicationExitIsNeeded) {
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {
                // Out arguments are set first so every early return below leaves them defined.
                shift = null;
                stayInApplication = false;
                applicationExitIsNeeded = false;
                // With an existing current shift, it must pass validation; otherwise a new shift
                // is created for this login.
                if (ShiftServiceManager.MyInstance.IsExistingCurrentShift(login)) {
                    // A failed validation shows its message and stops startup.
                    ValidationView validation = ShiftServiceManager.MyInstance.ValidateCurrentShift(login);
                    if (validation != null && !validation.Value) {
                        Splasher.MyInstance.Stop();
                        StandardMessageBox.Show(validation.Message, applicationTitle, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation);
                        applicationExitIsNeeded = true;
                        return;
                    }
                    // In normal mode a null current shift reaches the check after this block and
                    // ends with the shift error.
                    shift = ShiftServiceManager.MyInstance.GetCurrentShift(login);
                    // Only adjustment and semi-payment logins may pick a shift themselves when the
                    // current one cannot be loaded.
                    if (shift == null && (login.LoginMode == LoginModeEnum.Adjustment || login.LoginMode == LoginModeEnum.SemiPayment)) {
                        bool repeat = true;
                        // Repeats the choice until a shift is found; each empty result shows the
                        // shift error and offers the choice again, and only a Cancel leaves the
                        // loop early.
                        while (repeat) {
                            repeat = false;

                            if (login.LoginMode == LoginModeEnum.SemiPayment || login.LoginMode == LoginModeEnum.Adjustment) {

                                using (SelectShiftWindowManager windowManager = new SelectShiftWindowManager(login)) {
                                    // With accounting dates available the dedicated selection form
                                    // is used; otherwise a generic object pad lists shifts.
                                    if (windowManager.AccountingDates != null) {
                                        using (CashDeskPresentationLayer.FormSelectShift form = new CashDeskPresentationLayer.FormSelectShift(windowManager)) {
                                            form.CreateControl();
                                            form.VisibleChanged += new EventHandler(this.Form_VisibleChanged);
                                            shift = null;
                                            System.Windows.Forms.Application.Run(form);
                                            System.Windows.Forms.Application.DoEvents();
                                            form.VisibleChanged -= new EventHandler(this.Form_VisibleChanged);
                                        }
                                        // Cancel in the selection form stops startup.
                                        if (windowManager.DialogResult == DialogResult.Cancel) {
                                            Splasher.MyInstance.Stop();
                                            applicationExitIsNeeded = true;
                                            return;
                                        }
                                        this.SplasherStart(ProgressEnum.HandleShift_1150);
                                        // The selected identifier is resolved to a shift; a
                                        // missing or empty identifier leaves shift null and
                                        // triggers another attempt.
                                        if (windowManager.SelectedShift != null && !string.IsNullOrEmpty(windowManager.SelectedShift.Identifier)) {
                                            shift = ShiftServiceManager.MyInstance.GetShift(login, windowManager.SelectedShift.Identifier);
                                        }
                                        // Whether to come back after the window closes follows the
                                        // manager's GoBackAfterAction for this form.
                                        if (shift != null) {
                                            stayInApplication = windowManager.GoBackAfterAction;
                                        }
                                    } else {
                                        using (ShiftObjectPadWindowManager shiftWindowManager = new ShiftObjectPadWindowManager(login.GetServicesLogin())) {
                                            using (Torvozo.PresentationLayer.ObjectPadForm form = new Torvozo.PresentationLayer.ObjectPadForm(shiftWindowManager)) {
                                                form.StartPosition = FormStartPosition.CenterScreen;
                                                form.CreateControl();
                                                shift = null;
                                                Splasher.MyInstance.Stop();
                                                System.Windows.Forms.Application.Run(form);
                                                System.Windows.Forms.Application.DoEvents();

                                                // In the object pad both Cancel and None stop
                                                // startup, so closing the pad without a choice also
                                                // exits.
                                                if (shiftWindowManager.DialogResult == DialogResult.Cancel
                                                    || shiftWindowManager.DialogResult == DialogResult.None) {
                                                    Splasher.MyInstance.Stop();
                                                    applicationExitIsNeeded = true;
                                                    return;
                                                }
                                                this.SplasherStart(ProgressEnum.HandleShift_1150);
                                                // Exactly one selected id is required; zero or
                                                // several leave shift null and repeat the choice.
                                                if (shiftWindowManager.SelectedIds != null && shiftWindowManager.SelectedIds.Length == 1) {
                                                    shift = ShiftServiceManager.MyInstance.GetShift(login, (string)shiftWindowManager.SelectedIds[0]);
                                                }
                                                // A shift picked from the pad always leads back to
                                                // this choice after its window closes.
                                                if (shift != null) {
                                                    stayInApplication = true;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                            // An empty choice shows the shift error, and the loop offers the
                            // choice again.
                            if (shift == null) {
                                repeat = true;
                                StandardMessageBox.Show(FindMessage(LocalizationEnum.ErrorShift), applicationTitle, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation);
                            }
                        }
                    }
                } else {
                    // Without a current shift a new one is created for this login.
                    shift = ShiftServiceManager.MyInstance.CreateShift(login);
                }
                // No shift from either path: an error is shown and startup stops.
                if (shift == null) {
                    Splasher.MyInstance.Stop();
                    StandardMessageBox.Show(FindMessage(LocalizationEnum.ErrorShift), applicationTitle, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation);
                    applicationExitIsNeeded = true;
                    return;
                }
                // Opening may still fail; then the shift is cleared and startup stops after
                // showing the service message.
                ValidationView validationResult = ShiftServiceManager.MyInstance.OpenShift(login, shift);
                if (validationResult != null && !validationResult.Value) {
                    Splasher.MyInstance.Stop();
                    StandardMessageBox.Show(validationResult.Message, applicationTitle, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation);
                    shift = null;
                    applicationExitIsNeeded = true;
                    return;
                }
            }


            finally {
                if (TraceHelper.UseMethodCallTracking) {
                    TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }

        }

        #region Firmware threads

        /// <summary>
        /// Helper for the update thread running treatment.
        /// </summary>
        private class FirmwareUpdateThreadHelper {
            /// <summary>
            /// Holds what the update thread and the progress polling share: the login, the firmware
            /// item and the waiting form to update.
            /// </summary>
            private LoginView _login;
            private FirmwareUpdateView _firmware;
            private AbortableTask _abortableTask;
            public FirmwareUpdateThreadHelper(LoginView login, FirmwareUpdateView firmware, AbortableTask abortableTask) {
                this._login = login;
                this._firmware = firmware;
                this._abortableTask = abortableTask;
            }
            /// <summary>
            /// Must be set to the update thread before ReportProgressForFirmwareUpdate runs; when
            /// it is null that method returns at once.
            /// </summary>
            public Thread OwnerThread {
                get;
                set;
            }
            /// <summary>
            /// Written by UpdateFirmware on the update thread; read after the polling has seen that
            /// thread end.
            /// </summary>
            public ValidationView ValidationView {
                get;
                private set;
            }
            /// <summary>
            /// Runs on its own thread and stores the service result for HandleFirmwaresUpdate to
            /// check.
            /// </summary>
            public void UpdateFirmware() {
                this.ValidationView = IssuingServiceManager.MyInstance.UpdateFirmware(this._login, this._firmware);
            }
            /// <summary>
            /// Polls progress about once a second while the update thread is alive and shows it on
            /// the waiting form, for example "... 40%" with value 40.
            /// </summary>
            public void ReportProgressForFirmwareUpdate() {
                if (this.OwnerThread == null) {
                    return;
                }
                // The loop ends only when the update thread finishes, so a long update keeps the
                // waiting form open that long.
                while (this.OwnerThread.IsAlive) {
                    int percentCompleted = IssuingServiceManager.MyInstance.GetFirmwareUpdateProgress(this._login, this._firmware);
                    this._abortableTask.UpdateWaitingForm(CashDeskLoader.FindMessage(LocalizationEnum.UpdatingCodingUnitFirmware) + " " + percentCompleted + "%", percentCompleted);
                    Thread.Sleep(1000);
                }
            }
        }

        /// <summary>
        /// Asks whether to install the pending firmware updates and installs them one by one, each
        /// on its own thread with a progress form. The first failure shows its message and returns,
        /// skipping the remaining updates and the success message.
        /// </summary>
        private void HandleFirmwaresUpdate(string applicationTitle, LoginView login) {
            if (TraceHelper.UseMethodCallTracking) {
                TraceHelper.TraceMethodEntered(System.Reflection.MethodInfo.GetCurrentMethod());
            }
            try {
                // A null or empty list skips the question entirely.
                FirmwareUpdateView[] firmwareUpdates = CashDeskServices.IssuingServiceManager.MyInstance.GetFirmwareUpdates(login);
                if (firmwareUpdates != null && firmwareUpdates.Length > 0) {
                    Splasher.MyInstance.Stop();
                    // The splash is stopped before the Yes/No question so it does not cover the
                    // box.
                    StandardMessageBoxButtons answer = StandardMessageBox.Show(FindMessage(LocalizationEnum.UpdateFirmwaresQuestion), applicationTitle, StandardMessageBoxButtons.YesNo, StandardMessageBoxIcon.Question, string.Empty, StandardMessageBoxButtons.Yes);
                    this.SplasherStart(ProgressEnum.HandleFirmwaresUpdate_610);
                    if (answer == StandardMessageBoxButtons.Yes) {
                        foreach (FirmwareUpdateView firmware in firmwareUpdates) {

                            // A new waiting form object is used for each update, starting at 0
                            // percent.
                            AbortableTask abortableTask = new AbortableTask();
                            abortableTask.WaitingFormIcon = ApplicationServiceManager.MyInstance.GetApplicationIcon();
                            abortableTask.WaitingFormCaption = applicationTitle;
                            abortableTask.WaitingFormMessage = FindMessage(LocalizationEnum.UpdatingCodingUnitFirmware) + " " + 0 + "%";


                            FirmwareUpdateThreadHelper threadHelper = new FirmwareUpdateThreadHelper(login, firmware, abortableTask);
                            // The update runs on a separate thread while this thread drives the
                            // waiting form through DoAbortableWork.
                            System.Threading.Thread thread = new Thread(new ThreadStart(threadHelper.UpdateFirmware));
                            // OwnerThread is set before Start so the progress polling can watch
                            // this thread.
                            threadHelper.OwnerThread = thread;
                            // The update thread gets the caller's culture and UI culture so texts
                            // produced there match the login's language.
                            thread.CurrentCulture = Thread.CurrentThread.CurrentCulture;
                            thread.CurrentUICulture = Thread.CurrentThread.CurrentUICulture;
                            thread.Start();

                            // Runs the progress polling as the abortable work; it returns once the
                            // update thread has ended.
                            abortableTask.DoAbortableWork(new AbortableTask.Worker(threadHelper.ReportProgressForFirmwareUpdate), 0, true, false);
                            // Each update fetches a new icon for its waiting form, and that icon
                            // is disposed right after the work.
                            abortableTask.WaitingFormIcon.Dispose();

                            // A false Value is a failed update; a null result counts as success
                            // and the next update starts.
                            if (threadHelper.ValidationView != null && !threadHelper.ValidationView.Value) {
                                string detail = string.Empty;
                                if (firmware != null) {
                                    // Detail line "Name: file.bin", using only the file name
                                    // without its directory.
                                    detail = firmware.StringRepresentation + LocalizedText.Colon + " " + Path.GetFileName(firmware.Filename);
                                }
                                StandardMessageBox.Show(threadHelper.ValidationView.Message, applicationTitle, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation, detail);
                                // Returning here also skips the splash progress step at the end of
                                // this method.
                                return;
                            }
                        }
                        // Reached only when every update passed; the success message follows.
                        Splasher.MyInstance.Stop();
                        StandardMessageBox.Show(FindMessage(LocalizationEnum.UpdateFirmwaresSucess), applicationTitle, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Information);
                    }
                    this.SplasherStart(ProgressEnum.HandleFirmwaresUpdate_680);
                }

            }

            finally {
                if (TraceHelper.UseMethodCallTracking) {
                    TraceHelper.TraceMethodLeft(System.Reflection.MethodInfo.GetCurrentMethod());
                }
            }

        }

        #endregion Firmware threads

        /// <summary>
        /// Waits for the before-login preload, then the after-login one, each for at most five
        /// minutes. A timeout or a failed before-login result requests exit; a failed after-login
        /// result is returned to the retry loop.
        /// </summary>
        private CashDeskLoadingValidationView WaitWorkersWorkCompleted(string applicationTitle, out bool applicationExitIsNeeded) {

            applicationExitIsNeeded = false;

            // The limit applies to each worker separately: if the first worker takes 3 minutes,
            // the second still gets a fresh 5.
            TimeSpan maxWaitingTime = TimeSpan.FromMinutes(5);
            DateTime waitingBeginningTime = DateTime.Now;
            // Polls every 500 ms, so a finished worker is noticed within about half a second.
            while (this._workerPreLoadApplicationBeforeLogin.IsBusy && DateTime.Now - waitingBeginningTime <= maxWaitingTime) {
                System.Threading.Thread.Sleep(500);
            }
            // Still busy after the limit: startup stops with the preload failure message.
            if (this._workerPreLoadApplicationBeforeLogin.IsBusy && DateTime.Now - waitingBeginningTime > maxWaitingTime) {
                Splasher.MyInstance.Stop();
                StandardMessageBox.Show(FindMessage(LocalizationEnum.PreLoadApplicationFailed), applicationTitle, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation);
                applicationExitIsNeeded = true;
                return null;
            }
            // A before-login failure is final: its message is shown and startup stops, without
            // going back to the retry loop.
            if (this._preLoadApplicationBeforeLoginResult != null && !this._preLoadApplicationBeforeLoginResult.Value) {
                Splasher.MyInstance.Stop();
                Application.HelperClass.ShowValidationViewMessage(this._preLoadApplicationBeforeLoginResult);
                applicationExitIsNeeded = true;
                return null;
            }

            // The timer restarts so the after-login worker gets its own full waiting time.
            waitingBeginningTime = DateTime.Now;
            while (this._workerPreLoadApplicationAfterLogin.IsBusy && DateTime.Now - waitingBeginningTime <= maxWaitingTime) {
                System.Threading.Thread.Sleep(500);
            }
            if (this._workerPreLoadApplicationAfterLogin.IsBusy && DateTime.Now - waitingBeginningTime > maxWaitingTime) {
                Splasher.MyInstance.Stop();
                StandardMessageBox.Show(FindMessage(LocalizationEnum.PreLoadApplicationFailed), applicationTitle, StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Exclamation);
                applicationExitIsNeeded = true;
                return null;
            }
            // An after-login result that is not AllIsOK goes back to RunApplication, which decides
            // from its fields which steps to rerun; the workers stay alive so the after-login one
            // can be started again.
            if (this._preLoadApplicationAfterLoginResult != null && !this._preLoadApplicationAfterLoginResult.AllIsOK) {
                return this._preLoadApplicationAfterLoginResult;
            }

            // The workers are released only after both preloads succeeded.
            this._workerPreLoadCrystalReports.Dispose();
            this._workerPreLoadApplicationBeforeLogin.Dispose();
            this._workerPreLoadApplicationAfterLogin.Dispose();

            return null;
        }

        #endregion Sub methods to split up RunApplication

        #region Common graphic treatments

        /// <summary>
        /// Attached to every startup window: once the window becomes visible the splash is stopped
        /// and the window brought to the front.
        /// </summary>
        private void Form_VisibleChanged(object sender, EventArgs e) {
            if (sender is Form) {
                Form form = (Form)sender;
                if (form.Visible) {
                    Splasher.MyInstance.Stop();
                    // The cash desk window with no request to come back is the last window of the
                    // session, so the splash resources are released at once.
                    if (sender is CashDeskPresentationLayer.FormCashDesk && !this._stayInApplication) {
                        Splasher.MyInstance.Dispose();
                        this.SplashScreenManager.Dispose();
                    }
                    // Activate, Select, Focus and BringToFront are all called so the new window
                    // takes focus in place of the splash.
                    form.Activate();
                    form.Select();
                    form.Focus();
                    form.BringToFront();
                }
            }
        }

        /// <summary>
        /// Written by HandleShift through an out argument and read in Form_VisibleChanged while a
        /// cash desk window is shown.
        /// </summary>
        private bool _stayInApplication;

        /// <summary>
        /// Starts or restarts the shared splash with these settings, then shows the step's text and
        /// percentage, so the splash comes back after each message box.
        /// </summary>
        private void SplasherStart(ProgressEnum progressEnum) {
            Splasher.MyInstance.Start(this.SplashScreenManager);
            this.SplasherReportProgress(progressEnum);
        }
        /// <summary>
        /// Builds the status text and percentage from the enum name. For HandleLogin_330 the text
        /// is "&lt;name&gt; &lt;starting&gt;\n&lt;login message&gt;" and the bar is 25, from 330 /
        /// 1300 * 100 truncated.
        /// </summary>
        private void SplasherReportProgress(ProgressEnum progressEnum) {
            // Without an application name the first line stays empty and only the step message is
            // shown.
            string status = string.Empty;
            if (!string.IsNullOrEmpty(this.SplashScreenManager.ApplicationName)) {
                status = this.SplashScreenManager.ApplicationName;
                status +=  " " + CashDeskLoader.FindMessage(CashDeskLoader.LocalizationEnum.ApplicationIsStarting);
            }
            // The starting step shows only the first line; every other step may add its own
            // message.
            if (progressEnum != ProgressEnum.ApplicationIsStarting_0) {
                string tmp = progressEnum.ToString();
                LocalizationEnum localizationEnum = LocalizationEnum.ApplicationIsStarting;
                // The full name, such as "HandleLogin_330", matches no member, so the part before
                // the first underscore, "HandleLogin", is tried next.
                if (!EnumHelper.EnumTryParse<LocalizationEnum>(tmp, out localizationEnum)) {
                    localizationEnum = LocalizationEnum.ApplicationIsStarting;
                    // Cutting at the first underscore means a step name must itself contain no
                    // underscore.
                    if (tmp.Contains("_")) { tmp = tmp.Substring(0, tmp.IndexOf('_')); }
                    if (!EnumHelper.EnumTryParse<LocalizationEnum>(tmp, out localizationEnum)) {
                        localizationEnum = LocalizationEnum.ApplicationIsStarting;
                    }
                }
                // A name that matches nothing, such as "XXEnd", falls back to
                // ApplicationIsStarting and adds no second line.
                if (localizationEnum != LocalizationEnum.ApplicationIsStarting) {
                    status += "\n";
                    status += CashDeskLoader.FindMessage(localizationEnum);
                }
            }
            // A name without an underscore leaves progress at 0.
            int progress = 0;
            string progressString = progressEnum.ToString();
            // The text after the first underscore is the step number, for example "600" for
            // HandleFirmwaresUpdate_600.
            if (progressString.Contains("_")) {
                progressString = progressString.Substring(progressString.IndexOf('_') + 1);
                if (!int.TryParse(progressString, out progress)) {
                    progress = 0;
                }
                int maxProgress;
                // The maximum is read the same way from XXEnd_1300, giving 1300; if it could not
                // be parsed, 1 would be used.
                if (!int.TryParse(ProgressEnum.XXEnd_1300.ToString().Substring(ProgressEnum.XXEnd_1300.ToString().IndexOf('_') + 1), out maxProgress)) {
                    maxProgress = 1;
                }
                // Decimal division then truncation to int: 1200 gives 92 (92.3) and 1300 gives
                // 100.
                progress = (int)(progress / (decimal)maxProgress * 100);
            }

            // Sends the percentage and the status text to the shared splash.
            Splasher.MyInstance.ReportProgress(progress, status);
        }

        #endregion Common graphic treatments

    }

}
