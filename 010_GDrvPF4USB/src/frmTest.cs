namespace GDrvPF4USB
{
  using System;
  using System.ComponentModel;
  using System.Collections.Generic;
  using System.Windows.Forms;
  using System.Text;
  using System.Diagnostics.CodeAnalysis;


  /// <summary>
  /// Dialog to test the printer.
  /// </summary>
  public class frmTest : System.Windows.Forms.Form
  {
    /// <summary>
    /// Each value's integer position is the id in message group 0, so the order must not change.
    /// </summary>
    private enum MsgEnum
    {
      Title,
      cmdPrinterInfo,
      cmdSendCommand,
      cmdPrintSample,
      cmdPrintImage,
      cmdLoadFile,
      errSendCommand,
    }

    /// <summary>
    /// KeepOK leaves the printer's trailing "Ok" in the displayed reply; SuppressOK strips it.
    /// </summary>
    private enum SendCommandFlags
    {
      WaitAnswerKeepOK,
      WaitAnswerSuppressOK,
    }

    private System.ComponentModel.IContainer components = null;
    /// <summary>
    /// Must be set through the driver constructor. The parameterless constructor leaves it null,
    /// and Load dereferences it in LoadMessages.
    /// </summary>
    private UsbF4Driver _printerDriver;
    private Button cmdClose;
    internal TextBox txtDisplay;
    private Button cmdPrinterInfo;
    private Button cmdLoadFile;
    private Button cmdPrintSample;
    private Button cmdSendCommand;
    private TextBox txtCommand;
    private Button cmdPrintImage;
    private Button cmdClear;

    private string FindMsg(MsgEnum msg)
    {
      return GGlobal.MMessage.FindMessage(0, (int)msg);
    }


    /// <summary>
    /// Initializes a new instance of the <see cref="frmTest"/> class.
    /// </summary>
    public frmTest()
    {
      InitializeComponent();
    }


    /// <summary>
    /// Initializes a new instance of the <see cref="frmTest"/> class.
    /// </summary>
    /// <param name="printerDriver">The underlying printer driver.</param>
    public frmTest(UsbF4Driver printerDriver)
      : this()
    {
      this._printerDriver = printerDriver;
    }



    /// <summary>
    /// Close the current dialog.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void cmdClose_Click(object sender, EventArgs e)
    {
      this.Close();
    }


    /// <summary>
    /// Handles the Load event of the frmTest control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void frmTest_Load(object sender, EventArgs e)
    {
      LoadMessages();
    }


    /// <summary>
    /// Load the messages.
    /// </summary>
    private void LoadMessages()
    {
      this.Text = _printerDriver.Printer.PrinterType.Label + " - " + FindMsg(MsgEnum.Title);
      this.cmdLoadFile.Text = FindMsg(MsgEnum.cmdLoadFile);
      this.cmdPrinterInfo.Text = FindMsg(MsgEnum.cmdPrinterInfo);
      this.cmdPrintSample.Text = FindMsg(MsgEnum.cmdPrintSample);
      this.cmdSendCommand.Text = FindMsg(MsgEnum.cmdSendCommand);
      this.cmdClose.Text = GGlobal.GU.Translator.GetGlobalMessage(
        GUI.GDeclaration.EGGUIDglobalMessages.eglobalMessageDlgClose);
      this.cmdClear.Text = GGlobal.GU.Translator.GetGlobalMessage(
        GUI.GDeclaration.EGGUIDglobalMessages.eglobalMessageClear);
    }


    /// <summary>
    /// Send a print file in the printer.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void cmdLoadFile_Click(object sender, EventArgs e)
    {
      // Verbose is turned off before the upload, and no reply is read for that switch. The "Files"
      // request afterwards turns verbose on again through SendCommand.
      if (!SetVerbose(false))
        return;

      OpenFileDialog dlg = new OpenFileDialog();
      if (dlg.ShowDialog() != DialogResult.OK)
        return;

      this.Cursor = Cursors.WaitCursor;

      // The file list is only requested when the upload did not throw. Upload errors appear as a
      // message box, not in the display.
      this.ClearDisplay();
      bool success = true;
      try
      {
        this._printerDriver.LoadFileIntoPrinter(dlg.FileName);
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message);
        success = false;
      }

      if (success)
      {
        SendCommandWaitAnswer("Files");
      }

      this.Cursor = Cursors.Default;
    }


    /// <summary>
    /// Display printer information.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void cmdPrinterInfo_Click(object sender, EventArgs e)
    {
      // Early returns inside the using block still restore the cursor through Dispose.
      using (WaitCursor cursor = new WaitCursor(this))
      {
        this.ClearDisplay();

        // Display firmware version.
        for (int i = 0; i < 3; i++)
        {
          // Queries version slots 0, 1 and 2 in turn, stopping at the first failed one.
          if (!SendCommandWaitAnswer("?version$({0})", i))
            return;
        }

        // Display print heads version.
        if (!SendCommandWaitAnswer("? functest$(\"head\")"))
          return;

        // Display communication mode.
        Display("");
        // Results of the channel and file queries are not checked, so the second query runs even
        // if the first fails.
        SendCommandWaitAnswer("Setup Write \"" + _printerDriver.PrinterCommChannel + "\"");

        // Display printer files
        Display("");
        SendCommandWaitAnswer("Files");
      }
    }


    /// <summary>
    /// Send command.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void cmdSendCommand_Click(object sender, EventArgs e)
    {
      this.Cursor = this.Cursor = Cursors.WaitCursor;
      // Typed commands bypass string.Format, so braces typed by the user are sent unchanged.
      SendCommand(true, SendCommandFlags.WaitAnswerKeepOK, this.txtCommand.Text.Trim());
      this.Cursor = this.Cursor = Cursors.Default;
    }


    /// <summary>
    /// Send a command and wait for answer.
    /// </summary>
    /// <param name="format">The string format.</param>
    /// <param name="args">The arguments.</param>
    /// <returns><c>true</c> if the command is successful, else <c>false</c>.</returns>
    private bool SendCommandWaitAnswer(string format, params object[] args)
    {
      // The command text is a format string. A literal brace in a fixed command must be doubled
      // ("{{"), or string.Format throws FormatException.
      return this.SendCommand(false, SendCommandFlags.WaitAnswerSuppressOK, string.Format(format, args));
    }


    /// <summary>
    /// Send a command.
    /// </summary>
    /// <param name="displayCommand">
    /// <c>true</c> to display the command, else <c>false</c>.
    /// </param>
    /// <param name="flags">Command send flags.</param>
    /// <param name="command">The command to send.</param>
    /// <returns><c>true</c> if the command is successful, else <c>false</c>.</returns>
    [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
    private bool SendCommand(bool displayCommand, SendCommandFlags flags, string command)
    {
      // Every command first purges the buffer and turns verbose on, reading that switch's own
      // "Ok". This keeps stale bytes out of the answer read below.
      if (!SetVerbose(true))
        return false;

      // Display the command.
      if (displayCommand)
      {
        Display(command);
      }

      // Send the command.
      if (!this._printerDriver.SendCommand(command))
      {
        MessageBox.Show(FindMsg(MsgEnum.errSendCommand), this.Text);
        return false;
      }

      // Read data and answer.
      return ReadAllData(2000, flags == SendCommandFlags.WaitAnswerSuppressOK);
    }


    /// <summary>
    /// Set verbose mode.
    /// </summary>
    /// <param name="mode">if set to <c>true</c> verbose is on.</param>
    /// <returns><c>true</c> if successful, else <c>false</c>.</returns>
    private bool SetVerbose(bool mode)
    {
      // Purge communication buffer.
      this._printerDriver._comm.Purge();

      // Set verbose on or off
      string command = string.Format("sysvar(18)={0}", mode ? 10 : 0);
      if (!this._printerDriver.SendCommand(command))
      {
        MessageBox.Show(FindMsg(MsgEnum.errSendCommand), this.Text);
        return false;
      }

      // Only the switch to verbose produces a reply worth waiting for. When switching off, nothing
      // is read.
      if (mode)
      {
        // Read data and answer.
        return ReadAllData(500, true);
      }

      return true;
    }
    
    
    /// <summary>
    /// Read data until answer "Ok".
    /// </summary>
    /// <param name="timeout">Number of seconds before timeout.</param>
    /// <param name="bSuppressOK">if set to <c>true</c>, suppress "Ok" from the output.</param>
    /// <returns><c>true</c> if successful, else <c>false</c>.</returns>
    private bool ReadAllData(int timeout, bool bSuppressOK)
    {
      // Null means nothing arrived; the error box has already been shown.
      string info = ReadStringFromDevice(timeout, bSuppressOK);
      if (info == null)
        return false;

      // The multiline TextBox needs CRLF for line breaks. For example, "a\nb\n" is displayed as
      // "a\r\nb".
      info = info.TrimEnd('\n').Replace("\n", "\r\n");
      if (!string.IsNullOrEmpty(info))
      {
        Display(info);
      }

      return true;
    }


    /// <summary>
    /// Reads the string returned by a device.
    /// </summary>
    /// <param name="timeout">Number of seconds before timeout.</param>
    /// <param name="bSuppressOK">if set to <c>true</c>, suppress "Ok" from the output.</param>
    /// <returns>The string returned by the device, else <c>null</c>.</returns>
    private string ReadStringFromDevice(int timeout, bool bSuppressOK)
    {
      // Reads chunks until the whole accumulated text ends with "\nOk\n". The check runs on the
      // full result, so an "Ok" or a CRLF split across two reads is still recognised.
      string result = string.Empty;
      bool endFound = false;
      do
      {
        // Read data from the printer.
        byte[] data = this._printerDriver._comm.ReadData(timeout);
        // An empty or null read ends the loop even without "Ok"; whatever was collected so far is
        // returned.
        if (data == null || data.Length == 0)
          break;

        // Convert to string.
        result += Encoding.ASCII.GetString(data);

        result = result.Replace("\r\n", "\n");
        endFound = result.EndsWith("\nOk\n");
      } while (!endFound);

      if (endFound && bSuppressOK)
      {
        // Removes every "\nOk\n" occurrence, including the preceding line break. For example,
        // "A\nOk\nB\nOk\n" becomes "AB".
        result = result.Replace("\nOk\n", "");
      }

      // Check if there is any answer.
      if (string.IsNullOrEmpty(result) && !endFound)
      {
        MessageBox.Show(FindMsg(MsgEnum.errSendCommand), this.Text);
        return null;
      }

      return result;
    }


    /// <summary>
    /// Display a message on the terminal.
    /// </summary>
    /// <param name="msg">The message to display.</param>
    public void Display(string msg)
    {
      this.DisplayRaw(msg + "\r\n");
    }


    /// <summary>
    /// Display a raw message on the terminal.
    /// </summary>
    /// <param name="msg">The message to display.</param>
    public void DisplayRaw(string msg)
    {
      // Appends at the end by replacing an empty selection there, instead of reassigning the whole
      // Text.
      this.txtDisplay.SelectionStart = this.txtDisplay.Text.Length;
      this.txtDisplay.SelectedText = msg;
    }


    /// <summary>
    /// Clear the terminal.
    /// </summary>
    public void ClearDisplay()
    {
      this.txtDisplay.ResetText();
    }


    /// <summary>
    /// Display a message on the terminal.
    /// </summary>
    /// <param name="format">The message format.</param>
    /// <param name="args">The arguments.</param>
    public void Display(string format, params object[] args)
    {
      // A single-argument call such as Display("") binds to Display(string), not to this overload,
      // so text with braces is not formatted there.
      Display(string.Format(format, args));
    }


    /// <summary>
    /// Send a message to the printer.
    /// to configure the cutter mode.
    /// </summary>
    /// <returns><c>true</c> if successful, else <c>false</c>.</returns>
    private bool SendCutterMode()
    {
      // Any value other than -1 sends "cut 0 on"; -1 sends "cut off".
      if (_printerDriver.Printer.cut != -1)
      {
        return SendCommandWaitAnswer("cut 0 on");
      }
      else
      {
        return SendCommandWaitAnswer("cut off");
      }
    }


    /// <summary>
    /// Set printer position.
    /// </summary>
    /// <param name="x">The x position.</param>
    /// <param name="y">The y position.</param>
    /// <returns><c>true</c> if successful, else <c>false</c>.</returns>
    private bool SendPosition(int x, int y)
    {
      // The printer takes Y first, then X, each offset by the printer's dy/dx and multiplied by 8.
      // For example, x=10, y=5, dx=dy=0 sends "pp 40,80".
      return SendCommandWaitAnswer("pp {0},{1}",
        (_printerDriver.Printer.dy + y) * 8, (_printerDriver.Printer.dx + x) * 8);
    }


    /// <summary>
    /// Display dialog to print images in the printer.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void cmdPrintImage_Click(object sender, EventArgs e)
    {
      // Null means an error was already reported. An empty array still opens the dialog, but with
      // Print disabled.
      string[] images = GetImages();
      if (images == null)
        return;
      frmPrintImage.TestPrintImage(images, PrintImage);
    }


    /// <summary>
    /// Print an image in the printer.
    /// </summary>
    /// <param name="param">Parameters to the call.</param>
    /// <returns><c>true</c> if successful, else <c>false</c>.</returns>
    private bool PrintImage(PrintImageParam param)
    {
      if (!SendCutterMode())
        return false;

      // Image names ending in ".2" get "an 7" and "dir 4"; all others get "an 1" and "dir 1".
      int imageWidth = 1;
      int imageResolution = 1;
      if (param.Image.EndsWith(".2"))
      {
        imageWidth = 7;
        imageResolution = 4;
      }

      // The setup commands run in this fixed order before "primage" and "pf". The first failure
      // stops the sequence, so nothing is printed.
      if (!SendCommandWaitAnswer("cll"))
        return false;

      if (!SendCommandWaitAnswer("clip on"))
        return false;
          
      if (!SendCommandWaitAnswer("an {0}", imageWidth))
        return false;

      if (!SendCommandWaitAnswer("dir {0}", imageResolution))
        return false;

      if (!SendPosition(param.X, param.Y))
        return false;

      if (!SendCommandWaitAnswer("primage \"{0}\"", param.Image))
        return false;

      // Print
      return SendCommandWaitAnswer("pf");
    }


    /// <summary>
    /// Get the list of available printer images.
    /// The result is parsed and 
    /// only the images strings are returned.
    /// </summary>
    /// <returns>The list of available printer images.</returns>
    private string[] GetImages()
    {
      // The raw driver call is used instead of SendCommand so the reply is parsed here rather than
      // echoed to the display.
      if (!SetVerbose(true))
        return null;

      if (!this._printerDriver.SendCommand("images"))
      {
        MessageBox.Show(FindMsg(MsgEnum.errSendCommand), this.Text);
        return null;
      }

      List<string> result = new List<string>();

      // Read data from the printer.
      string info = ReadStringFromDevice(2000, true);
      if (info == null)
        return null;

      // Split the result.
      string[] lines = info.Split('\n');
      // Every split element is read, since the suppressed "Ok" also removes the final '\n'. For
      // example, "A.1  B.2\nC.1" yields A.1, B.2 and C.1.
      for (int i = 0; i < lines.Length; i++)
      {
        string txt = lines[i].Trim(' ');
        // The first blank line ends the list; any lines after it are ignored.
        if (string.IsNullOrEmpty(txt))
          break;

        // A line may list several names. Runs of spaces produce empty items, which are dropped.
        string[] items = txt.Split(' ');
        foreach (string item in items)
        {
          if (!string.IsNullOrEmpty(item))
          {
            result.Add(item);
          }
        }
      }

      return result.ToArray();
    }


    /// <summary>
    /// Print a sample to the printer.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The derived class will use this object 
    /// to send extended information to a handler.</param>
    [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
    private void cmdPrintSample_Click(object sender, EventArgs e)
    {
      using (WaitCursor cursor = new WaitCursor(this))
      {
        if (!SendCutterMode())
          return;

        if (!SendCommandWaitAnswer("cll"))
          return;

        if (!SendCommandWaitAnswer("clip on"))
          return;

        if (!SendCommandWaitAnswer("an {0}", 1))
          return;

        if (!SendCommandWaitAnswer("dir {0}", 1))
          return;

        if (!SendPosition(0, 0))
          return;

        if (!SendCommandWaitAnswer("prline {0},100", 832))
          return;

        // The line is drawn from the origin. The printer name is then printed at (25, 20) with
        // "dir 4".
        if (!SendPosition(25, 20))
          return;

        if (!SendCommandWaitAnswer("dir {0}", 4))
          return;

        // The printer name is passed as an argument, not as the format, so braces in it do not
        // break formatting.
        if (!SendCommandWaitAnswer("pt \"{0}\"", this._printerDriver.Printer.PrinterName))
          return;

        // Print
        SendCommandWaitAnswer("pf");
      }
    }


    /// <summary>
    /// Clear the display area.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void cmdClear_Click(object sender, EventArgs e)
    {
      this.ClearDisplay();
    }


    /// <summary>
    /// Cleans up any resources being used.
    /// </summary>
    /// <param name="disposing"><c>true</c> if managed resources should be disposed; otherwise, <c>false</c>.</param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }


    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    private void InitializeComponent()
    {
      this.cmdClose = new System.Windows.Forms.Button();
      this.txtDisplay = new System.Windows.Forms.TextBox();
      this.cmdPrinterInfo = new System.Windows.Forms.Button();
      this.cmdLoadFile = new System.Windows.Forms.Button();
      this.cmdPrintSample = new System.Windows.Forms.Button();
      this.cmdSendCommand = new System.Windows.Forms.Button();
      this.txtCommand = new System.Windows.Forms.TextBox();
      this.cmdPrintImage = new System.Windows.Forms.Button();
      this.cmdClear = new System.Windows.Forms.Button();
      this.SuspendLayout();
      // 
      // cmdClose
      // 
      this.cmdClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.cmdClose.Location = new System.Drawing.Point(489, 413);
      this.cmdClose.Name = "cmdClose";
      this.cmdClose.Size = new System.Drawing.Size(67, 26);
      this.cmdClose.TabIndex = 0;
      this.cmdClose.Text = "Close";
      this.cmdClose.UseVisualStyleBackColor = true;
      this.cmdClose.Click += new System.EventHandler(this.cmdClose_Click);
      // 
      // txtDisplay
      // 
      this.txtDisplay.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
      this.txtDisplay.BackColor = System.Drawing.SystemColors.Window;
      this.txtDisplay.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.txtDisplay.Location = new System.Drawing.Point(12, 169);
      this.txtDisplay.Multiline = true;
      this.txtDisplay.Name = "txtDisplay";
      this.txtDisplay.ReadOnly = true;
      this.txtDisplay.ScrollBars = System.Windows.Forms.ScrollBars.Both;
      this.txtDisplay.Size = new System.Drawing.Size(544, 238);
      this.txtDisplay.TabIndex = 12;
      // 
      // cmdPrinterInfo
      // 
      this.cmdPrinterInfo.Location = new System.Drawing.Point(12, 4);
      this.cmdPrinterInfo.Name = "cmdPrinterInfo";
      this.cmdPrinterInfo.Size = new System.Drawing.Size(130, 27);
      this.cmdPrinterInfo.TabIndex = 13;
      this.cmdPrinterInfo.Text = "Printer Info";
      this.cmdPrinterInfo.UseVisualStyleBackColor = true;
      this.cmdPrinterInfo.Click += new System.EventHandler(this.cmdPrinterInfo_Click);
      // 
      // cmdLoadFile
      // 
      this.cmdLoadFile.Location = new System.Drawing.Point(12, 37);
      this.cmdLoadFile.Name = "cmdLoadFile";
      this.cmdLoadFile.Size = new System.Drawing.Size(130, 27);
      this.cmdLoadFile.TabIndex = 14;
      this.cmdLoadFile.Text = "Load File";
      this.cmdLoadFile.UseVisualStyleBackColor = true;
      this.cmdLoadFile.Click += new System.EventHandler(this.cmdLoadFile_Click);
      // 
      // cmdPrintSample
      // 
      this.cmdPrintSample.Location = new System.Drawing.Point(12, 70);
      this.cmdPrintSample.Name = "cmdPrintSample";
      this.cmdPrintSample.Size = new System.Drawing.Size(130, 27);
      this.cmdPrintSample.TabIndex = 15;
      this.cmdPrintSample.Text = "Print Sample";
      this.cmdPrintSample.UseVisualStyleBackColor = true;
      this.cmdPrintSample.Click += new System.EventHandler(this.cmdPrintSample_Click);
      // 
      // cmdSendCommand
      // 
      this.cmdSendCommand.Location = new System.Drawing.Point(12, 136);
      this.cmdSendCommand.Name = "cmdSendCommand";
      this.cmdSendCommand.Size = new System.Drawing.Size(130, 27);
      this.cmdSendCommand.TabIndex = 16;
      this.cmdSendCommand.Text = "Send Command";
      this.cmdSendCommand.UseVisualStyleBackColor = true;
      this.cmdSendCommand.Click += new System.EventHandler(this.cmdSendCommand_Click);
      // 
      // txtCommand
      // 
      this.txtCommand.Location = new System.Drawing.Point(157, 140);
      this.txtCommand.Name = "txtCommand";
      this.txtCommand.Size = new System.Drawing.Size(89, 20);
      this.txtCommand.TabIndex = 17;
      // 
      // cmdPrintImage
      // 
      this.cmdPrintImage.Location = new System.Drawing.Point(12, 103);
      this.cmdPrintImage.Name = "cmdPrintImage";
      this.cmdPrintImage.Size = new System.Drawing.Size(130, 27);
      this.cmdPrintImage.TabIndex = 18;
      this.cmdPrintImage.Text = "Print Image";
      this.cmdPrintImage.UseVisualStyleBackColor = true;
      this.cmdPrintImage.Click += new System.EventHandler(this.cmdPrintImage_Click);
      // 
      // cmdClear
      // 
      this.cmdClear.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.cmdClear.Location = new System.Drawing.Point(462, 133);
      this.cmdClear.Name = "cmdClear";
      this.cmdClear.Size = new System.Drawing.Size(94, 27);
      this.cmdClear.TabIndex = 20;
      this.cmdClear.Text = "Clear";
      this.cmdClear.UseVisualStyleBackColor = true;
      this.cmdClear.Click += new System.EventHandler(this.cmdClear_Click);
      // 
      // frmTest
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(568, 451);
      this.Controls.Add(this.cmdClear);
      this.Controls.Add(this.cmdPrintImage);
      this.Controls.Add(this.txtCommand);
      this.Controls.Add(this.cmdSendCommand);
      this.Controls.Add(this.cmdPrintSample);
      this.Controls.Add(this.cmdLoadFile);
      this.Controls.Add(this.cmdPrinterInfo);
      this.Controls.Add(this.txtDisplay);
      this.Controls.Add(this.cmdClose);
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "frmTest";
      this.ShowIcon = false;
      this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
      this.Text = "frmTest";
      this.Load += new System.EventHandler(this.frmTest_Load);
      this.ResumeLayout(false);
      this.PerformLayout();
    }
  }
}
