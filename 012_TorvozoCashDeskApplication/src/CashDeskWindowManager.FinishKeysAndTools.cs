/*
 * Implements the cash desk window's end-of-session logic and its tool actions. FinishProcess
 * decides whether the application may close. It checks issuing and logout first, then offers lock,
 * save-and-close-shift, exit or cancel. On shift closing it asks for an accounting date and a
 * confirmation before calling the shift service. ProcessKeyPress turns digit keys into the current
 * operation's quantity, using the _withQuantityConcat flag and ClearTransaction. Most private tool
 * methods open a secondary window or external program under a wait cursor. UpdateSoftware and the
 * online configuration and automatic-logon tools can set ApplicationMustRestart, which later makes
 * FinishProcess skip its exit question.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Mail;

using System.Windows.Forms;

using TorvoZo.Windows.Forms;
using TorvoZo.Resources.CashDeskServices;
using Torvozo.CashDeskServices;
using Torvozo.Helpers;
using Torvozo.Internationalization;
using Torvozo.PresentationLayer;
using Torvozo.Services;
using LoginView = Torvozo.CashDeskServices.LoginView;

namespace Torvozo.CashDeskApplication
{
    internal partial class CashDeskWindowManager : Torvozo.CashDeskPresentationLayer.CashDeskWindowManager
    {
        #region ICashDeskWindowManager members
        /// <summary>
        /// Finish current process
        /// </summary>
        /// <returns>Result of the validation to finish process</returns>
        public override bool FinishProcess()
        {
            // Issuing must be complete before anything else; otherwise a validation message is
            // shown and the close is refused.
            if (!IssuingManager.IsIssuingDone())
            {
                Torvozo.Application.HelperClass.ShowValidationViewMessage(this, new ValidationView(false, this.FindMessage(LocalizationEnum.IssuingMustBeDone)));
                return false;
            }

            // Logout rules are checked against the current login, shift and transaction, and the
            // result is always displayed; as in the later failure checks, a null view does not
            // block the exit.
            ValidationView vv = LogoutServiceManager.MyInstance.ValidateLogout(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction);
            Torvozo.Application.HelperClass.ShowValidationViewMessage(this, vv);
            if (vv != null && !vv.Value)
            {
                return false;
            }

            // Automatic-logon sessions skip the exit question entirely and close without touching
            // the shift.
            if (_currentContext.Login.LoginMode == LoginModeEnum.AutoLogon)
            {
                return true;//Exit without asking
            }

            // Each choice pairs a command key with its localized label; the answer returned by the
            // question box is identified by comparing RelatedObject against these choices.
            OneToOneRelationStruct choiceExit = new OneToOneRelationStruct("cmdBreak", this.FindMessage(LocalizationEnum.LockApplicationButtonLabel));
            OneToOneRelationStruct choiceExitSaveShift = new OneToOneRelationStruct("cmdSaveExit", this.FindMessage(LocalizationEnum.SaveExitButtonLabel));
            OneToOneRelationStruct choiceExitWithoutSaveShift = new OneToOneRelationStruct("cmdExit", this.FindMessage(LocalizationEnum.ExitButtonLabel));
            OneToOneRelationStruct choiceExitCancel = new OneToOneRelationStruct("cmdCancel", this.FindMessage(LocalizationEnum.CancelButtonLabel));
            // Exit without saving is the default, and it stays selected when
            // ApplicationMustRestart is set and no question is asked, so FinishProcess then
            // returns true.
            OneToOneRelationStruct selectedChoiceExit = choiceExitWithoutSaveShift;

            // The buttons depend on rights: lock only if pausing the cashier is allowed,
            // save-and-exit only if the shift may be closed now. Exit and cancel are always
            // offered, with cancel as the default. Here a null rights view hides the option.
            if (!ApplicationMustRestart)
            {
                List<OneToOneRelationStruct> saveButtonsList = new List<OneToOneRelationStruct>();
                vv = LoginServiceManager.MyInstance.GetLoginRight(_currentContext.Login, LoginFunctionEnum.IsPauseCashierAllowed);
                if (vv != null && vv.Value)
                {
                    saveButtonsList.Add(choiceExit);
                }

                vv = ShiftServiceManager.MyInstance.ValidateCloseShift(_currentContext.Login, _currentContext.Shift);
                if (vv != null && vv.Value)
                {
                    saveButtonsList.Add(choiceExitSaveShift);
                }

                saveButtonsList.Add(choiceExitWithoutSaveShift);
                saveButtonsList.Add(choiceExitCancel);
                selectedChoiceExit = Torvozo.Application.HelperClass.ShowQuestionMessageBox(this, this.FindMessage(LocalizationEnum.ShiftExitMessageQuestion), String.Empty, saveButtonsList, choiceExitCancel);
            }

            // Shift-closing path: accounting date, confirmation, accounting date update, shift
            // closure, timer release, then success message.
            if (selectedChoiceExit.RelatedObject == choiceExitSaveShift.RelatedObject)
            {
                // Today is the accounting date unless the user may choose one; a null rights view
                // is taken as permission to choose.
                DateTime closureDateOnly = DateTime.Today;
                vv = ShiftServiceManager.MyInstance.GetShiftRight(_currentContext.Login, _currentContext.Shift, ShiftFunctionEnum.AllowToDefineShiftAccountingDateAtShiftClosingTime);
                if (vv == null || vv.Value)
                {
                    //Ask for accounting date
                    using (AccountingDateSelectionWindowManager ad = new AccountingDateSelectionWindowManager(_currentContext.Login, _currentContext.Shift, true))
                    {
                        // DialogResult is read right after the secondary-window event is raised;
                        // cancelling the date dialog aborts the whole exit.
                        this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(ad, null));

                        if (ad.DialogResult == DialogResult.Cancel)
                        {
                            return false;
                        }

                        // The chosen date replaces today only after the dialog was not cancelled.
                        closureDateOnly = ad.SelectedDateTime;
                    }
                }

                OneToOneRelationStruct choiceCloseShiftYes = new OneToOneRelationStruct("cmdCloseShiftYes", this.FindMessage(LocalizationEnum.ShiftClosingButtonYes));
                OneToOneRelationStruct choiceCloseShiftNo = new OneToOneRelationStruct("cmdCloseShiftNo", this.FindMessage(LocalizationEnum.ShiftClosingButtonNo));
                OneToOneRelationStruct selectedChoiceSaveShift = choiceCloseShiftNo;

                List<OneToOneRelationStruct> closingList = new List<OneToOneRelationStruct>();
                closingList.Add(choiceCloseShiftYes);
                closingList.Add(choiceCloseShiftNo);

                // Builds the confirmation detail text from dates that are neither MinValue nor
                // MaxValue. For example, a valid open date d1 and accounting date d2 give
                // "OpenLabel: d1 - AccountingLabel: d2". Without a usable open date, only the
                // accounting part appears, with no separator.
                string dates = String.Empty;
                if (_currentContext.Shift.OpenDate > DateTime.MinValue && _currentContext.Shift.OpenDate < DateTime.MaxValue)
                {
                    dates += this.FindMessage(LocalizationEnum.ShiftClosingHeaderOpenDate) + LocalizedText.Colon + " " + _currentContext.Shift.OpenDate.ToShortDateString();
                }

                if (closureDateOnly > DateTime.MinValue && closureDateOnly < DateTime.MaxValue)
                {
                    dates += (!String.IsNullOrEmpty(dates) ? " - " : String.Empty)
                             + this.FindMessage(LocalizationEnum.ShiftClosingHeaderAccountingDate) + LocalizedText.Colon + " " + closureDateOnly.ToShortDateString();
                }

                // No is the default; answering No leaves the application running with the shift
                // still open.
                selectedChoiceSaveShift = Torvozo.Application.HelperClass.ShowQuestionMessageBox(this, this.FindMessage(LocalizationEnum.ShiftClosingMessageQuestion), dates, closingList, choiceCloseShiftNo);
                if (selectedChoiceSaveShift.RelatedObject == choiceCloseShiftNo.RelatedObject)
                {
                    return false;
                }

                // The accounting date is stored before CloseShift; a failure of either step shows
                // its message and aborts the exit with the shift state as left by the service.
                vv = ShiftServiceManager.MyInstance.SetShiftAccountingDate(_currentContext.Login, _currentContext.Shift, closureDateOnly);
                Torvozo.Application.HelperClass.ShowValidationViewMessage(this, vv);
                if (vv != null && !vv.Value)
                {
                    return false;
                }

                vv = ShiftServiceManager.MyInstance.CloseShift(_currentContext.Login, _currentContext.Shift);
                Torvozo.Application.HelperClass.ShowValidationViewMessage(this, vv);
                if (vv != null && !vv.Value)
                {
                    return false;
                }

                // Release periodic event that will restart the transaction in the end
                if (tmrFollowUp != null)
                {
                    // Both timers are unhooked only after a successful closure; every earlier
                    // return leaves their Tick handlers attached.
                    tmrFollowUp.Tick -= this.tmrFollowUp_Tick;
                }

                if (this._tmrNotifications != null)
                {
                    this._tmrNotifications.Tick -= this.tmrNotifications_Tick; 
                }

                // Success is reported under the application title before returning true.
                this.OnStandardMessageBoxRequired(new StandardMessageBoxEventArgs(this.FindMessage(LocalizationEnum.ShiftClosingSuccess), ApplicationServiceManager.MyInstance.GetApplicationTitle(),
                                                                                              StandardMessageBoxButtons.OK, StandardMessageBoxIcon.Information));
                return true;
            }
            else if (selectedChoiceExit.RelatedObject == choiceExitWithoutSaveShift.RelatedObject)
            {
                // Plain exit closes without touching the shift.
                return true;
            }
            else if (selectedChoiceExit.RelatedObject == choiceExit.RelatedObject)
            {
                // Locking keeps the application running, so false is returned after
                // RunLockApplication.
                this.RunLockApplication();
                return false;
            }


            // Cancel, or any answer not matched above, refuses the close.
            return false;
        }

        /// <summary>
        /// Handle key pressed on 
        /// </summary>
        /// <param name="e">Key pressed event args</param>
        public override void ProcessKeyPress(KeyPressEventArgs e)
        {
            // Only characters accepted by IsOKForNumbers are handled; every other key is ignored
            // here.
            if (HelperClass.IsOKForNumbers(e.KeyChar))
            {
                // No current operation, or a quantity of Int32.MinValue, leaves nothing to edit.
                if (_currentContext.ProductOperation == null || _currentContext.ProductOperation.Quantity == Int32.MinValue)
                {
                    return;
                }

                // The quantity filter can make the field read-only or bound its range; a null
                // filter means no restriction below.
                NumericAttributeTypeView naQuantity = ProductOperationServiceManager.MyInstance.GetQuantityFilter(_currentContext.Login, _currentContext.Shift, _currentContext.Transaction, _currentContext.ProductOperation);
                if (naQuantity != null && naQuantity.AttributeValueRestrictions == AttributeValueRestrictionsEnum.ReadOnly)
                {
                    return;
                }

                // The new digit string comes from the key, the current quantity text and
                // _withQuantityConcat. That flag is set by each accepted non-zero quantity and
                // cleared by a zero entry.
                string newNumber = HelperClass.HandleCharForNumbers(e.KeyChar, _currentContext.ProductOperation.Quantity.ToString(), true, this._withQuantityConcat);//Other numbers restriction applies
                // An empty or null result is read as 0, which takes the reset branch below.
                if (newNumber == null || newNumber.Length == 0)
                {
                    newNumber = "0";
                }

                int enteredQuantity = Int32.Parse(newNumber);
                // A value equal to the current quantity is ignored, except 1. With quantity 1 and
                // a result of 1, the accept branch still runs: it clears the transaction display
                // and sets the concat flag but raises no change event.
                if (enteredQuantity != 1 && enteredQuantity == _currentContext.ProductOperation.Quantity)
                {
                    return;
                }

                // Zero never becomes the quantity: the preferred quantity is restored, and the
                // next digit is handled with the concat flag cleared.
                if (enteredQuantity == 0)
                {
                    ClearTransaction();
                    int oldQuantity = _currentContext.ProductOperation.Quantity;
                    UpdateContextWithPreferredData(PreferredDataEnum.Quantity);
                    this._withQuantityConcat = false;

                    // Notification and price update happen only if the preferred quantity differs
                    // from the old one; for example 5 reset to a preferred 1 notifies, 1 reset to
                    // 1 does not.
                    if (_currentContext.ProductOperation.Quantity != oldQuantity)
                    {
                        OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationQuantity"));
                        UpdateCurrentOperationPrices();
                    }
                }
                else if (naQuantity == null || (naQuantity != null && enteredQuantity >= naQuantity.MinValue && enteredQuantity <= naQuantity.MaxValue))
                {
                    // Out-of-range results are dropped silently: with limits 1 to 99, a result of
                    // 150 skips this branch and leaves quantity and flag as they were.
                    ClearTransaction();
                    this._withQuantityConcat = true;

                    if (_currentContext.ProductOperation.Quantity != enteredQuantity)
                    {
                        // The CurrentOperationQuantity notification and price recalculation follow
                        // every real change so bound views and totals stay in step.
                        _currentContext.ProductOperation.Quantity = enteredQuantity;
                        OnPropertyChanged(new PropertyChangedEventArgs("CurrentOperationQuantity"));
                        UpdateCurrentOperationPrices();
                    }
                }//Else ignore the digit
            }
        }
        #endregion

        /// <summary>
        /// Acts once per setting of _haveToEmptyOperationsToShow. The flag is cleared first, then
        /// the operations to show are updated with transaction data and the action pad is
        /// refreshed. With the flag false it does nothing.
        /// </summary>
        private void ClearTransaction()
        {
            if (_haveToEmptyOperationsToShow)
            {
                _haveToEmptyOperationsToShow = false;

                UpdateOperationsToShowWithTransactionData();
                this.UpdateActionPad();
            }
        }

        /// <summary>
        /// Opens path, reusing a running instance when possible. A short-lived probe instance is
        /// started to learn the process name, machine name and main window title, then closed and
        /// killed. A running process matching that name and, case-insensitively, that title is
        /// brought to the front. When no match is found, the path is simply started again. Any
        /// exception is traced and swallowed.
        /// </summary>
        private void LaunchApplicationWithPath(string path)
        {
            try
            {
                #region Set a taskbar button (SYNCHRONOUS) so other external applications could find it
                string strProcessName = null, strProcessMachineName = null, strProcessMainWindowTitle = null;
                using (Process proc = new Process())
                {
                    proc.StartInfo.FileName = path;
                    proc.StartInfo.WorkingDirectory = Path.GetDirectoryName(path);
                    proc.StartInfo.UseShellExecute = true;
                    proc.StartInfo.CreateNoWindow = true;
                    proc.StartInfo.WindowStyle = ProcessWindowStyle.Minimized;
                    proc.Start();
                    // Waits at most 500 ms for the probe to become idle so its main window title
                    // can be read.
                    proc.WaitForInputIdle(500);
                    strProcessName = proc.ProcessName;
                    strProcessMachineName = proc.MachineName;
                    strProcessMainWindowTitle = proc.MainWindowTitle;

                    //Now quit
                    proc.CloseMainWindow();
                    proc.WaitForInputIdle(500);
                    try
                    {
                        // Kill failures, for example when the probe has already exited after
                        // CloseMainWindow, are ignored.
                        proc.Kill();
                    }
                    catch
                    {
                    }
                }
                #endregion

                #region Launch the help application now
                // Without a name or title there is nothing to match, so the path is just started.
                if (String.IsNullOrEmpty(strProcessName) || String.IsNullOrEmpty(strProcessMainWindowTitle))
                {
                    Process.Start(path);
                    return;
                }

                Process[] allProcs = Process.GetProcessesByName(strProcessName, strProcessMachineName);
                if (allProcs.Length == 0)
                {
                    Process.Start(path);
                    return;
                }

                Process procToBringOnTop = null;
                foreach (Process proc in allProcs)
                {
                    // The first process that is still running, responding and shows the same title
                    // is used.
                    if (!proc.HasExited && proc.Responding && StringComparer.InvariantCultureIgnoreCase.Equals(proc.MainWindowTitle, strProcessMainWindowTitle)) //We found it
                    {
                        procToBringOnTop = proc;
                        break;
                    }
                }

                if (procToBringOnTop == null)
                {
                    Process.Start(path);
                    return;
                }

                //We have retrieved the process to bring on top. Let's do that now
                IntPtr ptrWindowHandle = IntPtr.Zero;

                // Polls for a main window handle, refreshing the cached process data each time: at
                // most 1000 attempts, each waiting up to 2000 ms for input idle.
                for (int i = 0; ptrWindowHandle == IntPtr.Zero && i < 1000; i++)
                {
                    procToBringOnTop.Refresh();
                    procToBringOnTop.WaitForInputIdle(2000);
                    ptrWindowHandle = procToBringOnTop.MainWindowHandle;
                }

                if (ptrWindowHandle == IntPtr.Zero)
                {
                    //Try another way
                    ptrWindowHandle = FindWindow(null, procToBringOnTop.MainWindowTitle);//Sync
                }

                if (ptrWindowHandle != IntPtr.Zero)
                {
                    // A minimized window is first asked to show again asynchronously, then focus
                    // is requested; with no handle found, nothing is brought forward.
                    if (IsIconic(ptrWindowHandle))
                    {
                        ShowWindowAsync(ptrWindowHandle, 9);
                    }

                    SetForegroundWindow(ptrWindowHandle);
                }
                #endregion
            }
            catch (Exception unknownEx)
            {
                // Failures are only traced; the caller gets no error, so ShowHelp still restores
                // its cursor.
                TraceHelper.WriteException(unknownEx);
            }
        }

        /// <summary>
        /// Opens the feedback e-mail window prefilled from the stored e-mail settings; sender and
        /// recipient fields that are missing or rejected as malformed are left editable in that
        /// window.
        /// </summary>
        private void MailTo()
        {
            Cursor cursorToRestore = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            EMailConfigurationView configuration = EMailServiceManager.MyInstance.GetEMailConfiguration();
            ValidationView vv = Torvozo.Application.HelperClass.ValidateEMailConfiguration(configuration);
            // An invalid configuration is reported and no window opens; the cursor is restored on
            // this path as on the normal one.
            if (vv != null && !vv.Value)
            {
                Torvozo.Application.HelperClass.ShowValidationViewMessage(this, vv);
                this.Cursor = cursorToRestore;
                return;
            }

            // With a null configuration that passed validation, no window is shown.
            if (configuration != null)
            {
                EMailWindowManager wmFeedBackMessage = new EMailWindowManager();
                if (!String.IsNullOrEmpty(configuration.SMTPServerAddress))
                {
                    wmFeedBackMessage.EMail.SmtpClient.Host = configuration.SMTPServerAddress;
                    // A port of 0 uses the host-only SmtpClient constructor, leaving the client's
                    // default port; otherwise host and port are both passed.
                    if (configuration.SMTPPortNumber == 0)
                    {
                        wmFeedBackMessage.EMail.SmtpClient = new SmtpClient(configuration.SMTPServerAddress);
                    }
                    else
                    {
                        wmFeedBackMessage.EMail.SmtpClient = new SmtpClient(configuration.SMTPServerAddress, configuration.SMTPPortNumber);
                    }
                }

                // An empty login sends the current user's default network credentials; otherwise
                // the stored login and password are used.
                if (String.IsNullOrEmpty(configuration.Login))
                {
                    wmFeedBackMessage.EMail.SmtpClient.Credentials = CredentialCache.DefaultNetworkCredentials;
                }
                else
                {
                    wmFeedBackMessage.EMail.SmtpClient.Credentials = new NetworkCredential(configuration.Login, configuration.Password);
                }

                wmFeedBackMessage.EMail.SmtpClient.DeliveryMethod = SmtpDeliveryMethod.Network;
                wmFeedBackMessage.EMail.SmtpClient.EnableSsl = configuration.UseSSLEncryption;

                // The sender field is editable only when no sender is configured, or when
                // assigning the configured one throws a FormatException.
                wmFeedBackMessage.EMail.AddressFromEnabled = String.IsNullOrEmpty(configuration.ShipperAddress);
                try
                {
                    wmFeedBackMessage.EMail.AddressFrom = configuration.ShipperAddress;
                }
                catch (FormatException)
                {
                    wmFeedBackMessage.EMail.AddressFromEnabled = true; //Configure it in the secondary window
                }

                // The recipient field follows the same rule: editable when no feedback address is
                // configured or when adding it throws a FormatException.
                wmFeedBackMessage.EMail.AddressesToEnabled = String.IsNullOrEmpty(configuration.FeedbackEMailAddress);
                if (!String.IsNullOrEmpty(configuration.FeedbackEMailAddress))
                {
                    try
                    {
                        wmFeedBackMessage.EMail.AddAddressTo(configuration.FeedbackEMailAddress);
                    }
                    catch (FormatException)
                    {
                        wmFeedBackMessage.EMail.AddressesToEnabled = true; //Configure it in the secondary window
                    }
                }

                wmFeedBackMessage.EMail.Subject = this.FindMessage(LocalizationEnum.FeedbackSubject);
                // CC, BCC and attachment areas are hidden for feedback messages.
                wmFeedBackMessage.EMail.AddressesCCVisible = false;
                wmFeedBackMessage.EMail.AddressesBCCVisible = false;
                wmFeedBackMessage.EMail.AttachmentsVisible = false;

                wmFeedBackMessage.UseTouchScreenExtension = this.UseTouchScreenExtension;

                this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(wmFeedBackMessage, null));
            }

            this.Cursor = cursorToRestore;
        }

        /// <summary>
        /// Lets the user edit the ticket's variable text in a secondary window; on OK, the edited
        /// value is written back as the attribute's DefaultValue and saved through the issuing
        /// service.
        /// </summary>
        private void PrintVariableTextOnTicket()
        {
            Cursor cursorToRestore = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            MultilineStringAttributeTypeView msatv = IssuingServiceManager.MyInstance.GetIssuingVariableText();

            using (IMultilineStringDataControlManager multilineStringManager = Torvozo.Application.HelperClass.GetMultilineStringAttributeTypeViewControlManager(msatv))
            {
                using (ControlMultilineStringData cmd = new ControlMultilineStringData(multilineStringManager))
                {
                    using (SecondaryWindowManager swmd = new SecondaryWindowManager())
                    {
                        swmd.TitleIcon = TorvoZo.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetIcon("TorvoZo.Resources.CashDeskServices.Actions.Ticket-Configuration");
                        swmd.DefinitionImage = TorvoZo.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap("TorvoZo.Resources.CashDeskServices.Actions.Ticket-Configuration", 32, 32);
                        swmd.DefinitionText = this.FindMessage(LocalizationEnum.GlossaryDefinitionForVariableText);
                        swmd.TitleText = this.FindMessage(LocalizationEnum.SingularTextForVariableText);
                        swmd.Size = PresentationLayerHelper.cSecondaryWindowBigSize;
                        swmd.ControlHeader = HelperClass.FormatLocalConfigurationHeader();

                        SecondaryWindowEventArgs swea = new SecondaryWindowEventArgs(swmd, cmd);
                        this.OnSecondaryWindowRequired(swea);

                        // The window's icon and image were loaded just for it and are released as
                        // soon as the secondary-window event returns.
                        swmd.TitleIcon.Dispose();
                        swmd.DefinitionImage.Dispose();

                        // Any result other than OK discards the edit; the using blocks dispose the
                        // window, control and data manager on return.
                        if (swmd.DialogResult != DialogResult.OK)
                        {
                            this.Cursor = cursorToRestore;
                            return;
                        }
                    }

                    // we have to pass the value from IDataControlManager to the AttributeType 
                    if ((cmd != null) && (multilineStringManager != null))
                    {
                        ((AttributeTypeView)msatv).DefaultValue = ((IDataControlManager)multilineStringManager).Value;
                    }

                    // The attribute now carries the edited text, and the service's validation
                    // result is shown to the user.
                    ValidationView vv = IssuingServiceManager.MyInstance.SetIssuingVariableText(msatv);
                    Torvozo.Application.HelperClass.ShowValidationViewMessage(this, vv);

                    this.Cursor = cursorToRestore;
                }
            }
        }

        /// <summary>
        /// Shows the trace window for the current login under a wait cursor and disposes it once
        /// the secondary-window event returns.
        /// </summary>
        private void ShowTraceWindow()
        {
            Cursor cursorToRestore = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            using (TraceWindowManager allTraceWindowManager = new TraceWindowManager(_currentContext.Login))
            {
                this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(allTraceWindowManager, null));
            }

            this.Cursor = cursorToRestore;
        }

        private void ShowAboutBox()
        {
            Cursor cursorToRestore = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            using (AboutBoxManager abm = new AboutBoxManager())
            {
                // The normal cursor is shown while the about box is up, and the wait cursor
                // returns while it is disposed.
                this.Cursor = Cursors.Default;
                this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(abm, null));
                this.Cursor = Cursors.WaitCursor;
            }

            this.Cursor = cursorToRestore;
        }

        private void ShowHelp()
        {
            Cursor cursorToRestore = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            // The help path is resolved for the current login's services login, then opened or
            // brought to the front by LaunchApplicationWithPath.
            string helpPath = ApplicationServiceManager.MyInstance.GetHelpFilePath(_currentContext.Login.GetServicesLogin());

            LaunchApplicationWithPath(helpPath);

            this.Cursor = cursorToRestore;
        }

        /// <summary>
        /// A null availability view counts as no update: an information message is shown and
        /// DoNotUpdateApplicationSoftware is called.
        /// </summary>
        private void UpdateSoftware()
        {
            ValidationView vv = ApplicationServiceManager.MyInstance.IsApplicationSoftwareUpdateAvailable();
            if (vv != null && vv.Value)
            {
                // An update is refused while the application cannot exit now, with a warning that
                // the transaction must be finished first.
                if (!CanExitApplicationNow())
                {
                    Torvozo.Application.HelperClass.ShowWarningMessageBox(this, this.FindMessage(LocalizationEnum.CannotUpdateApplicationNowTransactionMustBeFinished), String.Empty);
                    return;
                }

                StandardMessageBoxButtons mbb = Torvozo.Application.HelperClass.ShowQuestionMessageBox(this, this.FindMessage(LocalizationEnum.SoftwareUpdateAvailable), String.Empty);

                if (mbb == StandardMessageBoxButtons.Yes)
                {
                    vv = ApplicationServiceManager.MyInstance.UpdateApplicationSoftware();
                    Torvozo.Application.HelperClass.ShowValidationViewMessage(this, vv);

                    // Only a successful update requests a restart. Setting ApplicationMustRestart
                    // before the close request makes FinishProcess skip its exit question and
                    // leave without saving the shift.
                    if (vv.Value)
                    {
                        ApplicationMustRestart = true;
                        this.OnCloseWindowRequired(EventArgs.Empty);
                    }
                }
            }
            else
            {
                Torvozo.Application.HelperClass.ShowInformationMessageBox(this, this.FindMessage(LocalizationEnum.NoSoftwareUpdateAvailable), String.Empty);
                vv = ApplicationServiceManager.MyInstance.DoNotUpdateApplicationSoftware();
                Torvozo.Application.HelperClass.ShowValidationViewMessage(this, vv);
            }
        }

        private void ShowCoderMaintenance()
        {
            Cursor cursorToRestore = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            // Passes the whole current context to the maintenance window; cursor handling matches
            // ShowAboutBox.
            using (CoderMaintenanceWindowManager cmwm = new CoderMaintenanceWindowManager(_currentContext))
            {
                this.Cursor = Cursors.Default;
                this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(cmwm, null));
                this.Cursor = Cursors.WaitCursor;
            }

            this.Cursor = cursorToRestore;
        }

        private void ShowOnLineConfiguration()
        {
            Cursor cursorToRestore = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            OnLineConfigurationView configuration = OnLineServiceManager.MyInstance.GetOnLineConfiguration();
            OnLineServiceView[] onLineServices = OnLineServiceManager.MyInstance.GetOnLineServices(configuration);
            // The window is skipped only when both the configuration and the service list are
            // null; either one alone is enough to continue.
            if (configuration == null && onLineServices == null)
            {
                this.Cursor = cursorToRestore;
                return;
            }

            using (OnLineConfigurationWindowManager cm = new OnLineConfigurationWindowManager(configuration, false))
            {
                this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(cm, null));

                // Changes are saved only on OK, using the views read back from the window.
                if (cm.DialogResult == DialogResult.OK)
                {
                    configuration = cm.GetUpdatedOnLineConfigurationView();
                    onLineServices = cm.GetUpdatedOnLineServiceViews();

                    CashDeskLoadingValidationView cvv = OnLineServiceManager.MyInstance.SetOnLineConfiguration(configuration, onLineServices);
                    // A loading problem is copied into a ValidationView with its message, detail
                    // type and details so it can be shown through the usual helper.
                    if (cvv != null && !cvv.AllIsOK)
                    {
                        ValidationView vv = new ValidationView(true, cvv.Message);
                        vv.DetailType = cvv.DetailType;
                        vv.Details = cvv.Details;

                        Torvozo.Application.HelperClass.ShowValidationViewMessage(this, vv);
                    }

                    bool restartNeeded = false;
                    // The restart question is asked after saving; its view is shown, and a null
                    // view means no restart.
                    ValidationView restartNeededVV = OnLineServiceManager.MyInstance.IsRestartNeededAfterSetOnLineConfiguration();
                    Torvozo.Application.HelperClass.ShowValidationViewMessage(this, restartNeededVV);
                    restartNeeded = (restartNeededVV != null && restartNeededVV.Value);

                    if (restartNeeded)
                    {
                        OneToOneRelationStruct choiceCloseNow = new OneToOneRelationStruct("CloseNow", this.FindMessage(LocalizationEnum.CloseNow));
                        OneToOneRelationStruct choiceStayIn = new OneToOneRelationStruct("StayInApplication", this.FindMessage(LocalizationEnum.StayInApplication));
                        // Close now is the default choice; choosing it sets ApplicationMustRestart
                        // and requests the window to close, while staying in the application
                        // leaves it running.
                        OneToOneRelationStruct closeChoice = Torvozo.Application.HelperClass.ShowQuestionMessageBox(this, this.FindMessage(LocalizationEnum.RestartIsNeeded), string.Empty, new List<OneToOneRelationStruct>(new OneToOneRelationStruct[] { choiceCloseNow, choiceStayIn }), choiceCloseNow);
                        if (closeChoice.RelatedObject == choiceCloseNow.RelatedObject)
                        {
                            ApplicationMustRestart = true;
                            this.OnCloseWindowRequired(EventArgs.Empty);
                        }
                    }
                }
            }

            this.Cursor = cursorToRestore;
        }

        private void ShowAutoLogonConfiguration()
        {
            Cursor cursorToRestore = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            // When no automatic logon is stored, the current login supplies the starting values.
            LoginView autoLogon = LoginServiceManager.MyInstance.GetAutoLogon();

            using (LoginWindowManager cm = new LoginWindowManager(_currentContext.Login, autoLogon ?? _currentContext.Login, LoginWindowManager.LoginWindowManagerUsageEnum.UpdateAutoLogon))
            {
                this.OnSecondaryWindowRequired(new SecondaryWindowEventArgs(cm, null));

                if (cm.DialogResult == DialogResult.OK)
                {
                    // This method saves nothing itself; after OK it only asks whether the
                    // automatic-logon change needs a restart and offers the same close-now choice
                    // as the online configuration.
                    ValidationView rnanv = LoginServiceManager.MyInstance.IsRestartNeededAfterSetAutologon();
                    Torvozo.Application.HelperClass.ShowValidationViewMessage(this, rnanv);

                    if (rnanv != null && rnanv.Value)
                    {
                        OneToOneRelationStruct choiceCloseNow = new OneToOneRelationStruct("CloseNow", this.FindMessage(LocalizationEnum.CloseNow));
                        OneToOneRelationStruct choiceStayIn = new OneToOneRelationStruct("StayInApplication", this.FindMessage(LocalizationEnum.StayInApplication));
                        OneToOneRelationStruct closeChoice = Torvozo.Application.HelperClass.ShowQuestionMessageBox(this, this.FindMessage(LocalizationEnum.RestartIsNeeded), string.Empty, new List<OneToOneRelationStruct>(new OneToOneRelationStruct[] { choiceCloseNow, choiceStayIn }), choiceCloseNow);
                        if (closeChoice.RelatedObject == choiceCloseNow.RelatedObject)
                        {
                            ApplicationMustRestart = true;
                            this.OnCloseWindowRequired(EventArgs.Empty);
                        }
                    }
                }
            }

            this.Cursor = cursorToRestore;
        }
    }
}
