/*
 * Takes an activation key from the user, normalizes it and checks it locally, then activates it
 * online and saves an encrypted license file on success. The constructor gives the panel's
 * controls the form's current skin and fills captions from localized resources. The Load handler
 * then moves and resizes controls to fit the translated text. The register click handler
 * normalizes the key, validates it locally, awaits the online call and maps each result to a
 * dialog. It sets ActivationSuccessful only when the license file is saved, so callers should show
 * the form modally and read that property after it closes.
 */
using DevExpress.Utils;
using DevExpress.XtraEditors;
using fvp3.Helper;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Media;
using System.Reflection;
using System.Windows.Forms;
using fvp3.Util;

namespace fvp3.Lic
{
  public class RegisterForm : XtraForm
  {
    private BackgroundWorker bw;
    private IContainer components;
    private SimpleButton buyButton;
    private TextEdit textEdit1;
    private LabelControl keyLabel;
    private PanelControl panelControl1;
    private LabelControl labelControl3;
    private SimpleButton cancelButton;
    private HyperlinkLabelControl hyperlinkLabelControl1;
    private SimpleButton registerButton;
    private PictureEdit pictureEdit1;
    private LabelControl labelControl2;

    /// <summary>
    /// Set to true only after online activation succeeds and the license file is written. It stays
    /// false after Cancel or any error.
    /// </summary>
    public bool ActivationSuccessful { get; private set; }

    public RegisterForm()
    {
      ActivationSuccessful = false;

      InitializeComponent();

      // set up skinning
      var currentSkin = base.LookAndFeel.ActiveSkinName;
      // Only the children of panelControl1 are updated here; labelControl2 and buyButton sit
      // directly on the form. The panel is designed with UltraFlat, so each child that supports
      // look-and-feel is switched back to the form's skin.
      foreach (var ctl in panelControl1.Controls)
      {
        var c = ctl as DevExpress.LookAndFeel.ISupportLookAndFeel;
        if (c == null) continue;

        c.LookAndFeel.UseDefaultLookAndFeel = false;
        c.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin;
        c.LookAndFeel.SkinName = currentSkin;
      }

      // set initial captions
      Text = Resources.strings.RegFormTitle;
      labelControl2.Text = Resources.strings.RegFormPurchaseTitle;
      buyButton.Text = Resources.strings.RegFormPurchaseNow;
      labelControl3.Text = Resources.strings.RegFormKeyInstructions;
      keyLabel.Text = Resources.strings.RegFormActivationKey + ":";
      hyperlinkLabelControl1.Text = Resources.strings.RegFormLearnMore;
      cancelButton.Text = Resources.strings.Cancel;
      registerButton.Text = Resources.strings.RegFormRegisterButton;

      // set up button colors
      SkinHelper.SetGreenButtonColors(buyButton);

      // set dark skin colors
      if (SkinHelper.CurrentSkinName() == "FVP3 Blue")
      {
        // On the blue skin only the two panel labels get the lighter grey text.
        labelControl3.Appearance.ForeColor = Globals.Grey1;
        keyLabel.Appearance.ForeColor = Globals.Grey1;
      }
      else if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
      {
        panelControl1.BackColor = Globals.DarkSkinBackground;
        try
        {
          // The dark skin replaces the black loading animation with a white one. If the resource
          // stream is null, FromStream throws, the exception is swallowed and the designer's image
          // stays.
          var s = Assembly.GetExecutingAssembly().GetManifestResourceStream("fvp3.Resources.loading-white-32.gif");
          pictureEdit1.Image = System.Drawing.Image.FromStream(s);
        }
        catch (Exception) { }
      }
    }

    private void RegisterForm_Load(object sender, EventArgs e)
    {
      // re-position controls
      labelControl3.Left = (int)Math.Round(Width / 2.0 - labelControl3.Width / 2.0);
      // The key label's width depends on its translated caption, so the text box starts 4 scaled
      // pixels to its right.
      textEdit1.Left = keyLabel.Left + keyLabel.Width + DpiUtils.GetScaledDpiValue(4);
      // The form width cancels out, so the text box's right edge lines up with the cancel button's
      // right edge.
      textEdit1.Width = Width - textEdit1.Left - (Width - cancelButton.Left - cancelButton.Width);
      var rbSz = registerButton.CalcBestSize();
      var w = rbSz.Width + DpiUtils.GetScaledDpiValue(12);
      // A longer translated caption widens the button to its best size plus 12 scaled pixels and
      // shifts it left by the same amount, so its right edge stays put; the loading image moves
      // with it. Example: designed width 75, best width 90, and a scaled value of 12 give w = 102,
      // so both controls move 27 left.
      if (registerButton.Width < rbSz.Width)
      {
        var diff = w - registerButton.Width;
        registerButton.Width = w;
        registerButton.Left -= diff;
        pictureEdit1.Left -= diff;
      }
    }

    private async void registerButton_Click(object sender, EventArgs e)
    {
      // Upper-casing and trimming make lower-case keys and keys pasted with surrounding spaces
      // look the same.
      var key = textEdit1.Text.ToUpper().Trim();

      // count hyphens: valid keys must have exactly four
      var tmpArr = key.Split(new[] { '-' });
      // A key with no hyphens splits into one part, so numHyphens is 0.
      var numHyphens = tmpArr.Length - 1;

      // automatically add key hyphens if user forgot to enter them
      if (key.Length != 29 || numHyphens != 4)
      {
        // A well-formed key is 29 characters long: five groups of five characters and four
        // hyphens. For any other shape the hyphens are stripped, and if exactly 25 characters
        // remain they are regrouped in fives. Otherwise the key is passed on as typed.
        var noHyphens = key.Replace("-", "");
        if (noHyphens.Length == 25)
        {
          var modified = noHyphens.Substring(0, 5) + "-" + noHyphens.Substring(5, 5) + "-" + noHyphens.Substring(10, 5) + "-" + noHyphens.Substring(15, 5) + "-" + noHyphens.Substring(20, 5);
          key = modified;
        }
      }

      // validate
      if (LicUtils.ValidateRegKey(key) != LicenseValidationResult.VALID)
      {
        // If the local check fails, a dialog shows the expected pattern with a help link, and the
        // handler returns before any network call while the buttons are still enabled.
        var f = new Misc.OkHelpDialog(Resources.strings.RegLicErrorTitle,
                      Resources.strings.RegLicErrorInvalidKey + "\n\n<b>XXXXX-XXXXX-XXXXX-XXXXX-XXXXX<b>",
                      Resources.strings.RegLicErrorNeedActivationHelpLink, UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=activation_help"), false, false);
        SystemSounds.Beep.Play();
        f.ShowDialog(this);
        return;
      }

      // activate online
      registerButton.Enabled = false;
      cancelButton.Enabled = false;
      buyButton.Enabled = false;
      pictureEdit1.Visible = true;
      // The buttons are disabled and the spinner shown while the request runs, so the key can't be
      // submitted twice and Cancel can't close the form mid-request. They are enabled again before
      // the result is handled.
      var result = await OnlineLicUtils.ActivateRegLicense(key);
      registerButton.Enabled = true;
      cancelButton.Enabled = true;
      buyButton.Enabled = true;
      pictureEdit1.Visible = false;

      // handle result
      if (result == LicenseValidationResult.ACTIVATED)
      {
        // The key is saved with the current UTC time. The form closes only if the save reports
        // success; otherwise a general error is shown and ActivationSuccessful stays false.
        if (LicUtils.SaveLicenseFile(LicUtils.EncryptRegLicense(key, DateTime.UtcNow, false)))
        {
          XtraMessageBox.Show(this, Resources.strings.RegLicSuccess, Resources.strings.RegLicSuccessTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
          ActivationSuccessful = true;
          Close();
        }
        else
        {
          showError(Resources.strings.RegLicErrorGeneral);
        }
      }
      else if (result == LicenseValidationResult.ERROR_MAX_USED)
      {
        showError(Resources.strings.RegLicErrorMaxUsed1 + " " + Resources.strings.RegLicErrorMaxUsed2 + " " + Resources.strings.RegLicErrorMaxUsed3 + "\n\n" + Resources.strings.SupportContactHelpMessage);
      }
      else if (result == LicenseValidationResult.INVALID)
      {
        // The numeric enum value is added to the message so the exact result can be identified.
        showError(Resources.strings.RegLicErrorInvalidKey + "\n\nXXXXX-XXXXX-XXXXX-XXXXX-XXXXX\n\n" + Resources.strings.SupportContactHelpMessage + "\n\n" + Resources.strings.Error + ": " + (int)result);
      }
      else if (result == LicenseValidationResult.ERROR_REFUNDED)
      {
        showError(Resources.strings.RegLicErrorRevokedKey);
      }
      else if (result == LicenseValidationResult.ERROR_CONNECTING)
      {
        showError(Resources.strings.RegLicErrorGeneral + " " + Resources.strings.Error + ": " + (int)result);
      }
      else if (result == LicenseValidationResult.ERROR_NO_INTERNET)
      {
        // A missing internet connection gets the help-link dialog, like an invalid local key,
        // instead of a plain error box.
        var f = new Misc.OkHelpDialog(Resources.strings.RegLicErrorTitle,
                      Resources.strings.RegLicErrorConnection + "\n\n" + Resources.strings.LicErrorConnectMessage,
                      Resources.strings.LicErrorConnectClickHelp, UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=connect"), false, false);
        SystemSounds.Beep.Play();
        f.ShowDialog(this);
        return;
      }
      else
      {
        // Any result not handled above falls through to a general error that shows its numeric
        // code.
        showError(Resources.strings.RegLicErrorGeneral + " " + Resources.strings.Error + ": " + (int)result);
      }
    }

    private void showError(string msg)
    {
      // The error box is owned by this form and always uses the same title.
      XtraMessageBox.Show(this, msg, Resources.strings.RegLicErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
    }

    private void buyButton_Click(object sender, EventArgs e)
    {
      UrlHelper.OpenUrl(UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=upgrade"));
    }

    private void hyperlinkLabelControl1_HyperlinkClick(object sender, HyperlinkClickEventArgs e)
    {
      UrlHelper.OpenUrl(UrlHelper.GetTrackingUrl("https://vendor.example/rd/fvp3/links.php?l=learn_more"));
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// The English captions set here are replaced by localized strings in the constructor, and
    /// RegisterForm_Load adjusts the layout afterwards.
    /// </summary>
    private void InitializeComponent()
    {
      buyButton = new SimpleButton();
      textEdit1 = new TextEdit();
      keyLabel = new LabelControl();
      panelControl1 = new PanelControl();
      pictureEdit1 = new PictureEdit();
      registerButton = new SimpleButton();
      cancelButton = new SimpleButton();
      hyperlinkLabelControl1 = new HyperlinkLabelControl();
      labelControl3 = new LabelControl();
      labelControl2 = new LabelControl();
      ((ISupportInitialize)textEdit1.Properties).BeginInit();
      ((ISupportInitialize)panelControl1).BeginInit();
      panelControl1.SuspendLayout();
      ((ISupportInitialize)pictureEdit1.Properties).BeginInit();
      SuspendLayout();

      // buyButton
      buyButton.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
      buyButton.Appearance.BackColor = Color.FromArgb(67, 160, 71);
      buyButton.Appearance.BorderColor = Color.FromArgb(67, 160, 71);
      buyButton.Appearance.Font = new Font("Tahoma", 15f, FontStyle.Bold);
      buyButton.Appearance.ForeColor = Color.White;
      buyButton.Appearance.Options.UseBackColor = true;
      buyButton.Appearance.Options.UseBorderColor = true;
      buyButton.Appearance.Options.UseFont = true;
      buyButton.Appearance.Options.UseForeColor = true;
      buyButton.AppearanceHovered.BackColor = Color.FromArgb(76, 175, 80);
      buyButton.AppearanceHovered.Options.UseBackColor = true;
      buyButton.AppearancePressed.BackColor = Color.FromArgb(67, 160, 71);
      buyButton.AppearancePressed.Options.UseBackColor = true;
      buyButton.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
      buyButton.ImageOptions.AllowGlyphSkinning = DefaultBoolean.True;
      buyButton.ImageOptions.ImageToTextAlignment = ImageAlignToText.LeftCenter;
      buyButton.ImageOptions.ImageToTextIndent = 8;
      buyButton.ImageOptions.SvgImage = Properties.Resources.icons8_buy;
      buyButton.ImageOptions.SvgImageSize = new Size(32, 32);
      buyButton.Location = new Point(92, 90);
      buyButton.Name = "buyButton";
      buyButton.ShowFocusRectangle = DefaultBoolean.False;
      buyButton.Size = new Size(299, 47);
      buyButton.TabIndex = 1;
      buyButton.Text = "Purchase Now";
      buyButton.Click += new EventHandler(buyButton_Click);

      // textEdit1
      textEdit1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
      textEdit1.Location = new Point(91, 48);
      textEdit1.Name = "textEdit1";
      textEdit1.Properties.Appearance.BorderColor = SystemColors.ControlDark;
      textEdit1.Properties.Appearance.Options.UseBorderColor = true;
      textEdit1.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple;
      textEdit1.Properties.NullValuePrompt = "XXXXX-XXXXX-XXXXX-XXXXX-XXXXX";
      textEdit1.Size = new Size(384, 20);
      textEdit1.TabIndex = 2;

      // keyLabel
      keyLabel.Appearance.BackColor = Color.Transparent;
      keyLabel.Appearance.Options.UseBackColor = true;
      keyLabel.Location = new Point(12, 51);
      keyLabel.Name = "keyLabel";
      keyLabel.Size = new Size(74, 13);
      keyLabel.TabIndex = 27;
      keyLabel.Text = "Activation key:";

      // panelControl1
      panelControl1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
      panelControl1.Appearance.BackColor = Color.WhiteSmoke;
      panelControl1.Appearance.Options.UseBackColor = true;
      panelControl1.Controls.Add(pictureEdit1);
      panelControl1.Controls.Add(registerButton);
      panelControl1.Controls.Add(cancelButton);
      panelControl1.Controls.Add(hyperlinkLabelControl1);
      panelControl1.Controls.Add(textEdit1);
      panelControl1.Controls.Add(labelControl3);
      panelControl1.Controls.Add(keyLabel);
      panelControl1.Location = new Point(-2, 169);
      panelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat;
      panelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
      panelControl1.Name = "panelControl1";
      panelControl1.Size = new Size(487, 122);
      panelControl1.TabIndex = 2;

      // pictureEdit1
      pictureEdit1.Anchor = AnchorStyles.Top | AnchorStyles.Right;
      pictureEdit1.EditValue = Properties.Resources.loading_black_32;
      pictureEdit1.Location = new Point(297, 91);
      pictureEdit1.Name = "pictureEdit1";
      pictureEdit1.Properties.AllowFocused = false;
      pictureEdit1.Properties.AllowZoomOnMouseWheel = DefaultBoolean.False;
      pictureEdit1.Properties.Appearance.BackColor = Color.Transparent;
      pictureEdit1.Properties.Appearance.Options.UseBackColor = true;
      pictureEdit1.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
      pictureEdit1.Properties.ReadOnly = true;
      pictureEdit1.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto;
      pictureEdit1.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom;
      pictureEdit1.Size = new Size(16, 16);
      pictureEdit1.TabIndex = 3;
      pictureEdit1.Visible = false;

      // registerButton
      registerButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
      registerButton.Location = new Point(319, 87);
      registerButton.Name = "registerButton";
      registerButton.Size = new Size(75, 23);
      registerButton.TabIndex = 3;
      registerButton.Text = "Register";
      registerButton.Click += new EventHandler(registerButton_Click);

      // cancelButton
      cancelButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
      cancelButton.DialogResult = DialogResult.Cancel;
      cancelButton.Location = new Point(400, 87);
      cancelButton.Name = "cancelButton";
      cancelButton.Size = new Size(75, 23);
      cancelButton.TabIndex = 4;
      cancelButton.Text = "Cancel";

      // hyperlinkLabelControl1
      hyperlinkLabelControl1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
      hyperlinkLabelControl1.Appearance.BackColor = Color.Transparent;
      hyperlinkLabelControl1.Appearance.Options.UseBackColor = true;
      hyperlinkLabelControl1.Location = new Point(12, 97);
      hyperlinkLabelControl1.Name = "hyperlinkLabelControl1";
      hyperlinkLabelControl1.Size = new Size(58, 13);
      hyperlinkLabelControl1.TabIndex = 5;
      hyperlinkLabelControl1.Text = "Learn More";
      hyperlinkLabelControl1.HyperlinkClick += new HyperlinkClickEventHandler(hyperlinkLabelControl1_HyperlinkClick);

      // labelControl3
      labelControl3.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
      labelControl3.Appearance.BackColor = Color.Transparent;
      labelControl3.Appearance.Options.UseBackColor = true;
      labelControl3.Appearance.Options.UseTextOptions = true;
      labelControl3.Appearance.TextOptions.HAlignment = HorzAlignment.Center;
      labelControl3.Appearance.TextOptions.WordWrap = WordWrap.Wrap;
      labelControl3.AutoSizeMode = LabelAutoSizeMode.Vertical;
      labelControl3.Location = new Point(12, 17);
      labelControl3.Name = "labelControl3";
      labelControl3.Size = new Size(463, 13);
      labelControl3.TabIndex = 28;
      labelControl3.Text = "If you have already purchased File Viewer Plus, please enter your activation key below:";

      // labelControl2
      labelControl2.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
      labelControl2.Appearance.Font = new Font("Segoe UI", 17f, FontStyle.Bold);
      labelControl2.Appearance.Options.UseFont = true;
      labelControl2.Appearance.Options.UseTextOptions = true;
      labelControl2.Appearance.TextOptions.HAlignment = HorzAlignment.Center;
      labelControl2.Appearance.TextOptions.WordWrap = WordWrap.Wrap;
      labelControl2.AutoSizeMode = LabelAutoSizeMode.Vertical;
      labelControl2.Location = new Point(11, 30);
      labelControl2.Name = "labelControl2";
      labelControl2.Size = new Size(459, 31);
      labelControl2.TabIndex = 3;
      labelControl2.Text = "Don't own File Viewer Plus yet?";

      // RegisterForm
      AutoScaleDimensions = new SizeF(6f, 13f);
      AutoScaleMode = AutoScaleMode.Font;
      ClientSize = new Size(483, 289);
      Controls.Add(labelControl2);
      Controls.Add(buyButton);
      Controls.Add(panelControl1);
      MaximizeBox = false;
      MinimizeBox = false;
      MinimumSize = new Size(476, 321);
      Name = "RegisterForm";
      ShowIcon = false;
      ShowInTaskbar = false;
      SizeGripStyle = SizeGripStyle.Hide;
      StartPosition = FormStartPosition.CenterParent;
      Text = "Register File Viewer Plus";
      Load += new EventHandler(RegisterForm_Load);
      ((ISupportInitialize)textEdit1.Properties).EndInit();
      ((ISupportInitialize)panelControl1).EndInit();
      panelControl1.ResumeLayout(false);
      panelControl1.PerformLayout();
      ((ISupportInitialize)pictureEdit1.Properties).EndInit();
      ResumeLayout(false);
    }
  }
}
