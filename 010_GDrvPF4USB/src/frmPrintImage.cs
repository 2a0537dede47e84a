/*
 * A modal dialog that lets the user pick one of a given list of image names, enter an X and Y
 * offset in millimetres, and hand them to a print callback. TestPrintImage is the entry point: it
 * builds the form, stores the caller's delegate, sets translated captions, fills the drop-down and
 * shows the dialog modally. Each Print click packs the current values into a PrintImageParam and
 * calls that stored delegate. The dialog can be reused for several prints until Close or Esc ends
 * it.
 */
namespace GDrvPF4USB
{
  using System;
  using System.ComponentModel;
  using System.Drawing;
  using System.Windows.Forms;
  using System.Diagnostics.CodeAnalysis;


  /// <summary>
  /// Dialog to print images in the printer.
  /// </summary>
  public class frmPrintImage : System.Windows.Forms.Form
  {
    /// <summary>
    /// The integer value of each member is the message index that FindMsg looks up, so Title is 0
    /// and lblImage is 1; reordering members changes which text is shown.
    /// </summary>
    private enum MsgEnum
    {
      Title,
      lblImage,
    }

    private System.ComponentModel.IContainer components = null;

    private System.Windows.Forms.ComboBox cboImage;
    private System.Windows.Forms.Label lblImage;
    private System.Windows.Forms.Label lblX;
    private System.Windows.Forms.Label lblY;
    private System.Windows.Forms.Button cmdClose;
    private System.Windows.Forms.Button cmdPrint;
    private System.Windows.Forms.NumericUpDown updX;
    private System.Windows.Forms.NumericUpDown updY;

    /// <summary>
    /// Assigned only in TestPrintImage, and cmdPrint_Click invokes it.
    /// </summary>
    private DelegatePrintImage _printImageFunction;


    /// <summary>
    /// Looks messages up in group 1, the group reserved here for this dialog's texts.
    /// </summary>
    static string FindMsg(MsgEnum msg)
    {
      return GGlobal.MMessage.FindMessage(1, (int)msg);
    }


    /// <summary>
    /// Initializes a new instance of the <see cref="frmPrintImage"/> class.
    /// </summary>
    public frmPrintImage()
    {
      InitializeComponent();
    }


    /// <summary>
    /// Handles the Load event of the frmPrintImage control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void frmPrintImage_Load(object sender, EventArgs e)
    {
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
      this.cboImage = new System.Windows.Forms.ComboBox();
      this.lblImage = new System.Windows.Forms.Label();
      this.lblX = new System.Windows.Forms.Label();
      this.lblY = new System.Windows.Forms.Label();
      this.cmdClose = new System.Windows.Forms.Button();
      this.cmdPrint = new System.Windows.Forms.Button();
      this.updX = new System.Windows.Forms.NumericUpDown();
      this.updY = new System.Windows.Forms.NumericUpDown();
      ((System.ComponentModel.ISupportInitialize)(this.updX)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.updY)).BeginInit();
      this.SuspendLayout();
      // 
      // cboImage
      // 
      this.cboImage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboImage.FormattingEnabled = true;
      this.cboImage.Location = new System.Drawing.Point(104, 6);
      this.cboImage.Name = "cboImage";
      this.cboImage.Size = new System.Drawing.Size(176, 21);
      this.cboImage.TabIndex = 1;
      // 
      // lblImage
      // 
      this.lblImage.AutoSize = true;
      this.lblImage.Location = new System.Drawing.Point(12, 9);
      this.lblImage.Name = "lblImage";
      this.lblImage.Size = new System.Drawing.Size(36, 13);
      this.lblImage.TabIndex = 0;
      this.lblImage.Text = "Image";
      // 
      // lblX
      // 
      this.lblX.AutoSize = true;
      this.lblX.Location = new System.Drawing.Point(12, 35);
      this.lblX.Name = "lblX";
      this.lblX.Size = new System.Drawing.Size(39, 13);
      this.lblX.TabIndex = 2;
      this.lblX.Text = "X (mm)";
      // 
      // lblY
      // 
      this.lblY.AutoSize = true;
      this.lblY.Location = new System.Drawing.Point(12, 61);
      this.lblY.Name = "lblY";
      this.lblY.Size = new System.Drawing.Size(39, 13);
      this.lblY.TabIndex = 4;
      this.lblY.Text = "Y (mm)";
      // 
      // cmdClose
      // 
      this.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.cmdClose.Location = new System.Drawing.Point(213, 104);
      this.cmdClose.Name = "cmdClose";
      this.cmdClose.Size = new System.Drawing.Size(67, 26);
      this.cmdClose.TabIndex = 7;
      this.cmdClose.Text = "Close";
      this.cmdClose.UseVisualStyleBackColor = true;
      // 
      // cmdPrint
      // 
      this.cmdPrint.Location = new System.Drawing.Point(128, 104);
      this.cmdPrint.Name = "cmdPrint";
      this.cmdPrint.Size = new System.Drawing.Size(79, 26);
      this.cmdPrint.TabIndex = 6;
      this.cmdPrint.Text = "Print";
      this.cmdPrint.UseVisualStyleBackColor = true;
      this.cmdPrint.Click += new System.EventHandler(this.cmdPrint_Click);
      // 
      // updX
      // 
      this.updX.Location = new System.Drawing.Point(104, 33);
      this.updX.Maximum = new decimal(new int[] {
            150,
            0,
            0,
            0});
      this.updX.Name = "updX";
      this.updX.Size = new System.Drawing.Size(44, 20);
      this.updX.TabIndex = 3;
      // 
      // updY
      // 
      this.updY.Location = new System.Drawing.Point(104, 59);
      this.updY.Maximum = new decimal(new int[] {
            104,
            0,
            0,
            0});
      this.updY.Name = "updY";
      this.updY.Size = new System.Drawing.Size(44, 20);
      this.updY.TabIndex = 5;
      // 
      // frmPrintImage
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.CancelButton = this.cmdClose;
      this.ClientSize = new System.Drawing.Size(292, 144);
      this.Controls.Add(this.updY);
      this.Controls.Add(this.updX);
      this.Controls.Add(this.cmdPrint);
      this.Controls.Add(this.cmdClose);
      this.Controls.Add(this.lblY);
      this.Controls.Add(this.lblX);
      this.Controls.Add(this.lblImage);
      this.Controls.Add(this.cboImage);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "frmPrintImage";
      this.ShowIcon = false;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
      this.Text = "frmPrintImage";
      this.Load += new System.EventHandler(this.frmPrintImage_Load);
      ((System.ComponentModel.ISupportInitialize)(this.updX)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.updY)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();
    }


    /// <summary>
    /// Test print images.
    /// </summary>
    /// <param name="images">The images.</param>
    /// <param name="printImageFunction">The function to print the image.</param>
    internal static void TestPrintImage(string[] images, DelegatePrintImage printImageFunction)
    {
      frmPrintImage frm = new frmPrintImage();

      frm._printImageFunction = printImageFunction;

      frm.Text = FindMsg(MsgEnum.Title);
      frm.lblImage.Text = FindMsg(MsgEnum.lblImage);
      frm.cmdClose.Text = GGlobal.GU.Translator.GetGlobalMessage(
        GUI.GDeclaration.EGGUIDglobalMessages.eglobalMessageDlgClose);
      frm.cmdPrint.Text = GGlobal.GU.Translator.GetGlobalMessage(
        GUI.GDeclaration.EGGUIDglobalMessages.eglobalMessageDlgPrint);

      frm.cboImage.Items.AddRange(images);
      // With no images, Print is disabled so cmdPrint_Click never reads an empty selection.
      if (frm.cboImage.Items.Count > 0)
      {
        frm.cboImage.SelectedIndex = 0;
      }
      else
      {
        frm.cmdPrint.Enabled = false;
      }

      // Blocks until the dialog closes; cmdClose's Cancel result and CancelButton let Esc close it
      // too.
      frm.ShowDialog();
    }



    private void cmdPrint_Click(object sender, EventArgs e)
    {
      // The casts drop any fraction, and the spin boxes bound X to 0–150 and Y to 0–104.
      PrintImageParam param = new PrintImageParam(
        (int)this.updX.Value,
        (int)this.updY.Value,
        (string)this.cboImage.SelectedItem);

      this.Cursor = this.Cursor = Cursors.WaitCursor;
      this._printImageFunction(param);
      this.Cursor = this.Cursor = Cursors.Default;
    }
  }
}
