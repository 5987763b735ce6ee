/*
 * Shows a file's details as a scrollable column of name/value rows, rebuilt in full on every
 * RefreshFileInfo call. Until the first call the designer's loading panel fills the control;
 * RefreshFileInfo finds either that panel or its own earlier scroll area, builds a new
 * XtraScrollableControl off-screen and then swaps it in. Layout runs top to bottom on one running
 * vertical offset: addFig writes a group's title, optional subtitle and rows, addHeaderRow draws a
 * separator, and addFileInfoDotComFig closes the list with a link button and a padding label. The
 * corner menu button and right-clicks on the scroll area or any row label all open the same popup
 * menu, whose items act on the stored fileInfo. Colours are chosen on each call from the current
 * skin name.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Svg;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using fvp3.Data;
using fvp3.Helper;
using fvp3.Misc;
using fvp3.Resources;
using fvp3.Util;

namespace fvp3.Controls
{
    public partial class FileInfoControl : XtraUserControl
    {
        /// <summary>
        /// Recolours the loading panel for the Blue and Dark skins, computes the DPI-scaled layout
        /// sizes and replaces the designer captions with localised strings.
        /// </summary>
        public FileInfoControl()
        {
            InitializeComponent();

            if (SkinHelper.CurrentSkinName() == "FVP3 Blue")
            {
                initialLoadingPanel.BackColor = Globals.BlueBackgroundLight;
                labelControl1.Appearance.ForeColor = Globals.Grey1;
            }
            else if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
            {
                initialLoadingPanel.BackColor = Globals.DarkSkinBackgroundDark;
                labelControl1.Appearance.ForeColor = Color.White;

                // Any exception while reading or decoding the white animation is swallowed, and
                // the designer's black animation stays in place.
                try
                {
                    Stream myStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("fvp3.Resources.loading-white-32.gif");
                    pictureEdit1.Image = Image.FromStream(myStream);
                }
                catch (Exception)
                {

                }
            }

            // These static fields are shared by all instances and reassigned on every
            // construction; the layout methods below read them on each refresh.
            TITLE_LEFT = DpiUtils.GetScaledDpiValue(16);
            TITLE_HEIGHT = DpiUtils.GetScaledDpiValue(20);
            ROW_HEIGHT = DpiUtils.GetScaledDpiValue(18);
            SPACER_HEIGHT = DpiUtils.GetScaledDpiValue(12);
            DEFAULT_XSPLIT_LOCATION = DpiUtils.GetScaledDpiValue(90);

            copyFileInfoButton.Caption = strings.FileInfoCopyToClipboard;
            showAsTextButton.Caption = strings.FileInfoShowAsText;
            copyFilePathButton.Caption = strings.FileInfoCopyFilePath;
            saveButton.Caption = strings.FileInfoSaveToFile;
            labelControl1.Text = strings.Loading + "...";
        }

        /// <summary>
        /// Pixel sizes after DPI scaling: TITLE_HEIGHT is the gap after a title without subtitle
        /// and between groups, ROW_HEIGHT is one name/value row, SPACER_HEIGHT is a blank item or
        /// the gap after a subtitle, and DEFAULT_XSPLIT_LOCATION is the width of the right-aligned
        /// name column.
        /// </summary>
        private static int TITLE_LEFT;
        private static int TITLE_HEIGHT;
        private static int ROW_HEIGHT;
        private static int SPACER_HEIGHT;
        private static int DEFAULT_XSPLIT_LOCATION;
        /// <summary>
        /// Last value passed to RefreshFileInfo and null before that; the popup menu handlers read
        /// it.
        /// </summary>
        private fvp3.Data.FileInfo fileInfo;

        public fvp3.Data.FileInfo GetCurrentFileInfo()
        {
            return this.fileInfo;
        }

        /// <summary>
        /// Stores the new info and rebuilds the display; returns early if the control is disposed,
        /// and redraws nothing if neither the loading panel nor an earlier scroll area is among its
        /// children.
        /// </summary>
        public void RefreshFileInfo(fvp3.Data.FileInfo newFileInfo)
        {
            const string fiScrollableControl = "fiScrollableControl";

            if (this.IsDisposed)
                return;

            this.fileInfo = newFileInfo;
            // Each completed refresh removes the control it finds here and adds exactly one new
            // scroll area, so one of the two names is expected among the children.
            Control previousDisplayedControl = null;
            foreach (Control c in this.Controls)
            {
                if (c.Name != null && (c.Name.Equals("initialLoadingPanel") || c.Name.Equals(fiScrollableControl)))
                {
                    previousDisplayedControl = c;
                    break;
                }
            }

            // The new info has already been stored, so the menu actions use it even when nothing
            // is redrawn.
            if (previousDisplayedControl == null)
                return;

            XtraScrollableControl sc = new XtraScrollableControl();
            sc.Name = fiScrollableControl;
            // Starts from the replaced control's colour, then overrides it for the two known
            // skins.
            sc.BackColor = previousDisplayedControl.BackColor;
            if (SkinHelper.CurrentSkinName() == "FVP3 Blue")
            {
                sc.BackColor = Globals.BlueBackgroundLight;
            }
            else if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
            {
                sc.BackColor = Globals.DarkSkinBackgroundDark;
            }

            // Sized before docking so the width-based layout in addFig, createDescLabel and
            // addHeaderRow uses the control's current width.
            sc.Width = this.Width;
            sc.Height = this.Height;
            sc.Dock = DockStyle.Fill;

            // Any failure while building the button, such as loading its SVG icon, skips the
            // button but lets the rest of the refresh continue.
            try
            {
                SimpleButton menuButton = new BorderlessButton();
                // Placed against the right edge using the replaced control's width; the top-right
                // anchor keeps it there when the area resizes.
                menuButton.Location = new Point(previousDisplayedControl.Width - DpiUtils.GetScaledDpiValue(24), 0);
                menuButton.Size = new Size(DpiUtils.GetScaledDpiValue(24), DpiUtils.GetScaledDpiValue(32));
                menuButton.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
                menuButton.Appearance.BackColor = Color.Transparent;
                menuButton.Appearance.BorderColor = Globals.BlueBackgroundLight;
                menuButton.Appearance.Options.UseBackColor = true;
                menuButton.AllowFocus = false;
                menuButton.LookAndFeel.Style = LookAndFeelStyle.UltraFlat;
                menuButton.LookAndFeel.UseDefaultLookAndFeel = false;
                menuButton.ShowFocusRectangle = DefaultBoolean.False;
                menuButton.TabStop = false;
                menuButton.ButtonStyle = BorderStyles.NoBorder;

                Assembly thisExe = System.Reflection.Assembly.GetExecutingAssembly();
                string resource;
                menuButton.ImageOptions.AllowGlyphSkinning = DefaultBoolean.True;
                if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
                {
                    menuButton.Appearance.ForeColor = Color.White;
                    resource = "fvp3.Resources.icons8-menu-vertical-white.svg";
                }
                else
                {
                    menuButton.Appearance.ForeColor = Color.Black;
                    resource = "fvp3.Resources.icons8-menu-vertical-black.svg";
                }
                System.IO.Stream svg = thisExe.GetManifestResourceStream(resource);
                menuButton.ImageOptions.SvgImage = SvgImage.FromStream(svg);
                menuButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
                menuButton.ImageOptions.SvgImageSize = new Size(22, 22);
                // The hover and press handlers recolour the button by skin, and Click opens the
                // popup menu just below it.
                menuButton.Click += new EventHandler(menuButtonClicked);
                menuButton.MouseEnter += new EventHandler(menuButtonMouseEnter);
                menuButton.MouseLeave += new EventHandler(menuButtonMouseLeave);
                menuButton.MouseDown += new MouseEventHandler(menuButtonMouseDown);
                menuButton.MouseUp += new MouseEventHandler(menuButtonMouseUp);

                sc.Controls.Add(menuButton);
            }
            catch (Exception)
            {

            }

            // Right-clicks on empty space in the scroll area open the popup menu.
            sc.MouseClick += new MouseEventHandler(scrollableControl_MouseClick);

            // vloc is the running top offset; each add method returns the y of its last element
            // and callers add TITLE_HEIGHT before starting the next group.
            int vloc = DpiUtils.GetScaledDpiValue(14);
            vloc = this.addFig(newFileInfo.GeneralFileInfo, sc, DEFAULT_XSPLIT_LOCATION, vloc);
            vloc = this.addHeaderRow(sc, vloc);

            foreach (FileInfoGroup fig in newFileInfo.SpecificFileInfoGroups)
            {
                vloc += TITLE_HEIGHT;
                vloc = this.addFig(fig, sc, DEFAULT_XSPLIT_LOCATION, vloc);
                vloc = this.addHeaderRow(sc, vloc);
            }

            // The ExifTool group is optional and is skipped entirely when null.
            if (newFileInfo.ExifToolFileInfo != null)
            {
                vloc += TITLE_HEIGHT;
                vloc = this.addFig(newFileInfo.ExifToolFileInfo, sc, DEFAULT_XSPLIT_LOCATION, vloc);
                vloc = this.addHeaderRow(sc, vloc);
            }

            // Reads this.fileInfo, which now equals newFileInfo; the link button is added only
            // when the path yields a non-empty extension.
            string ext = FileUtils.GetFileExtension(fileInfo.FilePath);
            vloc += TITLE_HEIGHT;
            vloc = this.addFileInfoDotComFig(newFileInfo.FileInfoDotComData, newFileInfo.FileType, sc, vloc, !String.IsNullOrEmpty(ext));

            // Only an earlier scroll area is disposed; the loading panel is removed but kept,
            // since the initialLoadingPanel field still references it.
            this.Controls.Remove(previousDisplayedControl);
            this.Controls.Add(sc);
            if (previousDisplayedControl.Name == fiScrollableControl)
            {
                previousDisplayedControl.Dispose();
            }
        }

        #region ContextMenu

        /// <summary>
        /// Converts the button's bottom-left corner from its parent's coordinates to screen
        /// coordinates, so the menu opens directly under it.
        /// </summary>
        private void menuButtonClicked(object sender, EventArgs e)
        {
            SimpleButton btn = (SimpleButton)sender;
            popupMenu1.ShowPopup(btn.Parent.PointToScreen(new Point(btn.Location.X, btn.Location.Y + btn.Height)));
        }

        /// <summary>
        /// Skins other than Blue and Dark leave the colour unchanged on press, hover and release.
        /// </summary>
        private void menuButtonMouseDown(object sender, MouseEventArgs e)
        {
            SimpleButton btn = (SimpleButton)sender;
            if (SkinHelper.CurrentSkinName() == "FVP3 Blue")
            {
                btn.Appearance.BackColor = Globals.BlueSkinButtonMouseDown;
            }
            else if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
            {
                btn.Appearance.BackColor = Globals.DarkSkinButtonMouseDown;
            }
        }

        private void menuButtonMouseEnter(object sender, EventArgs e)
        {
            SimpleButton btn = (SimpleButton)sender;
            if (SkinHelper.CurrentSkinName() == "FVP3 Blue")
            {
                btn.Appearance.BackColor = Globals.BlueSkinButtonMouseOver;
            }
            else if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
            {
                btn.Appearance.BackColor = Globals.DarkSkinButtonMouseOver;
            }
        }

        /// <summary>
        /// Leaving resets to transparent for every skin.
        /// </summary>
        private void menuButtonMouseLeave(object sender, EventArgs e)
        {
            SimpleButton btn = (SimpleButton)sender;
            btn.Appearance.BackColor = Color.Transparent;
        }

        /// <summary>
        /// On release the pointer is still over the button, so the hover colour is restored rather
        /// than cleared.
        /// </summary>
        private void menuButtonMouseUp(object sender, MouseEventArgs e)
        {
            SimpleButton btn = (SimpleButton)sender;

            if (SkinHelper.CurrentSkinName() == "FVP3 Blue")
            {
                btn.Appearance.BackColor = Globals.BlueSkinButtonMouseOver;
            }
            else if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
            {
                btn.Appearance.BackColor = Globals.DarkSkinButtonMouseOver;
            }
        }

        #endregion

        /// <summary>
        /// Lays out one group from vloc and returns the top of its last row. With the unscaled
        /// sizes 16, 20, 18 and 12, no subtitle and three rows from 14: title at 14, rows at 34, 52
        /// and 70, vloc reaches 88 and 70 is returned; addHeaderRow then draws its rule at 86.
        /// </summary>
        private int addFig(FileInfoGroup fig, XtraScrollableControl c, int xSplitLocation, int vloc)
        {
            LabelControl titleLabel = new LabelControl();
            titleLabel.LookAndFeel.UseDefaultLookAndFeel = false;
            titleLabel.LookAndFeel.Style = LookAndFeelStyle.UltraFlat;
            titleLabel.Text = fig.Title;
            titleLabel.Font = new Font(titleLabel.Font, FontStyle.Bold);
            if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
            {
                titleLabel.Appearance.ForeColor = Color.White;
            }
            else
            {
                titleLabel.Appearance.ForeColor = Globals.Grey1;
            }

            titleLabel.Location = new Point(TITLE_LEFT, vloc);
            c.Controls.Add(titleLabel);

            // With a subtitle, it sits one ROW_HEIGHT under the title and the rows begin a further
            // ROW_HEIGHT plus SPACER_HEIGHT down; without one, rows start TITLE_HEIGHT under the
            // title.
            if (!String.IsNullOrEmpty(fig.SubTitle))
            {
                vloc += ROW_HEIGHT;

                LabelControl subTitleLabel = new LabelControl();
                subTitleLabel.LookAndFeel.UseDefaultLookAndFeel = false;
                subTitleLabel.LookAndFeel.Style = LookAndFeelStyle.UltraFlat;
                if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
                {
                    subTitleLabel.Appearance.ForeColor = Color.White;
                }
                else
                {
                    subTitleLabel.Appearance.ForeColor = Globals.Grey1;
                }
                subTitleLabel.Text = fig.SubTitle;
                subTitleLabel.Location = new Point(TITLE_LEFT, vloc);
                subTitleLabel.AutoSizeMode = LabelAutoSizeMode.None;
                subTitleLabel.AutoEllipsis = true;
                // Stretches to the right edge less 2 scaled pixels, never below 1 pixel on a very
                // narrow container, and the right anchor lets it follow resizes.
                subTitleLabel.Width = Math.Max(1, c.Width - subTitleLabel.Left - DpiUtils.GetScaledDpiValue(2));
                subTitleLabel.Anchor = ((AnchorStyles.Top | AnchorStyles.Left)
                                        | AnchorStyles.Right);
                c.Controls.Add(subTitleLabel);

                vloc += ROW_HEIGHT;
                vloc += SPACER_HEIGHT;
            }
            else
            {
                vloc += TITLE_HEIGHT;
            }

            // An item with an empty name becomes a vertical gap instead of a row; otherwise the
            // name column is xSplitLocation plus the group's PixelOffset wide and the value fills
            // the remaining width.
            foreach (Tuple<string, string> pair in fig.Items)
            {
                if (!String.IsNullOrEmpty(pair.Item1))
                {
                    var first = this.createLabel(pair.Item1, vloc, xSplitLocation + fig.PixelOffset);
                    c.Controls.Add(first);
                    c.Controls.Add(this.createDescLabel(pair.Item2, first.Width, vloc, c.Width - first.Width));
                    vloc += ROW_HEIGHT;
                }
                else
                {
                    vloc += SPACER_HEIGHT;
                }
            }

            // Undoes the last step so a trailing row's top is returned; if the last item was a
            // blank, the result lands ROW_HEIGHT above the end of that gap.
            vloc -= ROW_HEIGHT;

            return vloc;
        }

        /// <summary>
        /// Adds the final group, then a button whose caption and target depend on whether the group
        /// has items: none gives the submit link, otherwise a link carrying the URL-encoded
        /// extension of fileType. A blank padding label always follows.
        /// </summary>
        private int addFileInfoDotComFig(FileInfoGroup fig, FileType fileType, XtraScrollableControl c,
                                         int vloc, bool hasExtension)
        {
            vloc = this.addFig(fig, c, DEFAULT_XSPLIT_LOCATION, vloc);
            // Moves two rows, less 2 scaled pixels, below the top of the group's last row to place
            // the button.
            vloc += ROW_HEIGHT;
            vloc += ROW_HEIGHT - DpiUtils.GetScaledDpiValue(2);

            string url;
            string buttonText;

            if (fig.Items.Count == 0)
            {
                buttonText = strings.SubmitToFileInfoDotCom;
                url = "https://viewer.example/rd/fvp3/links.php?l=submit";
            }
            else
            {
                buttonText = strings.ViewAtFileInfoDotCom;
                url = "https://viewer.example/rd/fvp3/ext.php?t=" + UrlHelper.EncodeUrl(fileType.Extension);
            }

            if (hasExtension)
            {
                SimpleButton externalLinkBut = new SimpleButton();
                externalLinkBut.AutoSize = false;

                // Failure to load the link icon leaves a text-only button.
                try
                {
                    Stream svg = Assembly.GetExecutingAssembly().GetManifestResourceStream("fvp3.Resources.icons8-external-link-thin.svg");
                    externalLinkBut.ImageOptions.SvgImage = SvgImage.FromStream(svg);
                    externalLinkBut.ImageOptions.ImageToTextAlignment = ImageAlignToText.RightCenter;
                    externalLinkBut.ImageOptions.AllowGlyphSkinning = DefaultBoolean.True;
                    externalLinkBut.ImageOptions.ImageToTextIndent = 6;
                    externalLinkBut.ImageOptions.SvgImageSize = new Size(9, 9);
                }
                catch (Exception)
                {
                }

                externalLinkBut.Text = buttonText;
                externalLinkBut.Width = DpiUtils.GetScaledDpiValue(152);
                externalLinkBut.Left = DpiUtils.GetScaledDpiValue(40);
                externalLinkBut.Top = vloc;
                // The lambda captures url and builds the tracking URL only when clicked.
                externalLinkBut.Click += delegate
                {
                    string incomingTrackingUrl = UrlHelper.GetTrackingUrl(url);
                    UrlHelper.OpenUrl(incomingTrackingUrl);
                };

                c.Controls.Add(externalLinkBut);

                // Width starts at 152 scaled pixels and only grows when the caption and icon need
                // more room.
                var desiredSize = externalLinkBut.CalcBestSize();

                if (desiredSize.Width > externalLinkBut.Width)
                {
                    externalLinkBut.Width = desiredSize.Width;
                }

                // Advances past the button so the padding label sits beneath it.
                vloc += externalLinkBut.Height;

            }


            // This empty label extends the scrollable content below the last element, and vloc
            // then points just past it.
            c.Controls.Add(this.createLabel(String.Empty, vloc, DEFAULT_XSPLIT_LOCATION));
            vloc += ROW_HEIGHT;

            return vloc;
        }

        /// <summary>
        /// Builds a right-aligned name label at x = 0 with the given width; a non-empty name gets a
        /// trailing colon, while an empty name keeps the label text unset. Overlong text is cut
        /// with an ellipsis, and the tooltip handler shows it in full.
        /// </summary>
        private LabelControl createLabel(string s, int top, int width)
        {
            LabelControl lbl = new LabelControl();
            lbl.MouseClick += new MouseEventHandler(labelControl_MouseClick);
            lbl.LookAndFeel.UseDefaultLookAndFeel = false;
            lbl.LookAndFeel.Style = LookAndFeelStyle.UltraFlat;
            if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
            {
                lbl.Appearance.ForeColor = Color.White;
            }
            else
            {
                lbl.Appearance.ForeColor = Globals.Grey1;
            }
            lbl.Appearance.TextOptions.HAlignment = HorzAlignment.Far;
            lbl.AutoSizeMode = LabelAutoSizeMode.None;
            lbl.AutoEllipsis = true;

            if (!String.IsNullOrEmpty(s))
            {
                lbl.Text = s + ":";
            }

            lbl.Location = new Point(0, top);
            lbl.Width = width;

            return lbl;
        }

        private LabelControl createDescLabel(string s, int left, int top, int width)
        {
            LabelControl lbl = new LabelControl();
            lbl.MouseClick += new MouseEventHandler(labelControl_MouseClick);
            lbl.LookAndFeel.UseDefaultLookAndFeel = false;
            lbl.LookAndFeel.Style = LookAndFeelStyle.UltraFlat;
            if (SkinHelper.CurrentSkinName() == "FVP3 Dark")
            {
                lbl.Appearance.ForeColor = Color.White;
            }
            else
            {
                lbl.Appearance.ForeColor = Globals.Grey1;
            }

            // Replaces CRLF, lone CR and lone LF each with ".." so a multi-line value fits one
            // row; null or empty values pass through as they are.
            if (!String.IsNullOrEmpty(s))
            {
                s = Regex.Replace(s, @"\r\n?|\n", "..");
            }

            lbl.Text = s;
            lbl.AutoSizeMode = LabelAutoSizeMode.None;
            lbl.AutoEllipsis = true;
            // Starts 4 scaled pixels past the name column and is 6 pixels narrower than the width
            // passed in, never below 1. With a 221-pixel container and a 90-pixel name column, 131
            // comes in, giving x = 94 and width 125.
            lbl.Location = new Point(left + DpiUtils.GetScaledDpiValue(4), top);
            lbl.Width = Math.Max(1, width - DpiUtils.GetScaledDpiValue(6));
            lbl.Anchor = ((AnchorStyles.Top | AnchorStyles.Left)
                                | AnchorStyles.Right);

            return lbl;
        }

        /// <summary>
        /// Draws a horizontal rule across the full width 16 scaled pixels below vloc and returns
        /// the rule's y, so the next group is placed relative to it.
        /// </summary>
        private int addHeaderRow(XtraScrollableControl c, int vloc)
        {
            vloc += DpiUtils.GetScaledDpiValue(16);
            LabelControl separatorLabel = new LabelControl();
            separatorLabel.Text = string.Empty;
            separatorLabel.AutoSizeMode = LabelAutoSizeMode.None;
            separatorLabel.LineVisible = true;
            separatorLabel.Location = new Point(0, vloc);
            separatorLabel.Width = c.Width;
            separatorLabel.Anchor = ((AnchorStyles.Top | AnchorStyles.Left)
                                    | AnchorStyles.Right);
            c.Controls.Add(separatorLabel);

            return vloc;
        }

        /// <summary>
        /// Only controls whose exact type is LabelControl qualify, so subclasses get no tooltip.
        /// The text is measured with the label's own font and string format, and a tooltip carrying
        /// the full text is shown only when it is wider than the client width less 2 scaled pixels,
        /// which is when the ellipsis has shortened it.
        /// </summary>
        private void toolTipController1_GetActiveObjectInfo(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e)
        {
            if (e.SelectedControl.GetType() == typeof(LabelControl))
            {
                LabelControl lbl = e.SelectedControl as LabelControl;

                // A Graphics from labelControl1 serves only to measure the text and is disposed
                // right after.
                Graphics g = this.labelControl1.CreateGraphics();
                float width = g.MeasureString(lbl.Text, lbl.Appearance.Font, lbl.ClientRectangle.Location, lbl.Appearance.TextOptions.GetStringFormat()).Width;
                g.Dispose();

                if (Convert.ToInt32(width) > (lbl.ClientSize.Width - DpiUtils.GetScaledDpiValue(2)))
                {
                    e.Info = new ToolTipControlInfo(e.SelectedControl, lbl.Text);
                }
            }
        }

        /// <summary>
        /// Copies the plain-text form of the stored info, built by FileInfoHelper.
        /// </summary>
        private void copyFileInfoButton_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            Clipboard.SetText(FileInfoHelper.GetFileInfoPlainText(fileInfo));
        }

        private void scrollableControl_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                XtraScrollableControl c = (XtraScrollableControl)sender;
                popupMenu1.ShowPopup(c.PointToScreen(new Point(e.X, e.Y)));
            }
        }

        private void labelControl_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                LabelControl c = (LabelControl)sender;
                popupMenu1.ShowPopup(c.PointToScreen(new Point(e.X, e.Y)));
            }
        }

        private void copyButton_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            System.Windows.Forms.MessageBox.Show(((LabelControl)sender).Text);
        }

        /// <summary>
        /// Opens a non-modal text view of the stored info, with this control passed as its owner.
        /// </summary>
        private void showAsTextButton_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            FileInfoTextForm fiForm = new FileInfoTextForm(this.fileInfo);
            fiForm.Show(this);
        }

        private void copyFilePathButton_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            // Copies only the file path, not the details.
            Clipboard.SetText(this.fileInfo.FilePath);
        }

        /// <summary>
        /// Passes the stored info to FileInfoHelper, which does the saving.
        /// </summary>
        private void saveButton_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            FileInfoHelper.DoSaveFileInfo(this.fileInfo);
        }
    }
}
