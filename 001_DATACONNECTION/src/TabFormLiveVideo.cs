/*
 * Shows a live pair of USB images, sends key commands, and keeps a 16-row sheet of captured
 * left/right frames. The constructor fills pbL and pbR from the sheet boxes' tags and subscribes
 * to FsmUSBComm's static events. Load gathers the buttons into keyButtons. Frames arrive through
 * Usb_ImageReceived, which marshals onto the UI thread. pBox_MouseDown must run before MouseUp or
 * any context-menu handler, because it sets the shared fields tagStr, ClickPictureBoxL and
 * ClickPictureBoxR that those handlers read.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
namespace DATACONNECTION
{
	public partial class TabFormLiveVideo : Form , ITabPanel
	{

#region DECLARATIONS
   /// <summary>
   /// Hold panelMain's size as measured at the end of Load, after the first resize pass has fitted
   /// it to the form.
   /// </summary>
   private int DefaultWidth;
   private int DefaultHeight;
   /// <summary>
   /// Set only through the write-only tabPage property.
   /// </summary>
   private TabPage tabPage_;
	
	#endregion DECLARATIONS

	

		#region CONSTRUCTOR


		public TabFormLiveVideo()
		{
			// Must run first, because every following line touches controls that
			// InitializeComponent creates.
			InitializeComponent();
			    btnStartStop.Text = FsmText.BUTTON_START_VIDEO;
                chkBoxRotation.Text = FsmText.CHECKBOX_ROTATE;
                this.Text = FsmText.TAB_CAPTION_LIVE_VIDEO;
                ClearLiveImages();
                // Fills pbL and pbR before any mouse handler can run, since pBox_MouseDown indexes
                // both arrays.
                SetpPictureBox();
                this.Resize += FormVideoPanel_Resize;
                this.panelMain.Resize += new EventHandler(panelMain_Resize);
            #region set even event-handler for mouse wheel on pnlBaseScreen
                    this.MouseWheel += this.FormVideoPanel_MouseWheel;
            #endregion set even event-handler for mouse wheel on pnlBaseScreen
                    // These are static events, so the handlers can be raised from outside the UI
                    // thread. That is why EnableButtons and Usb_ImageReceived go through Invoke.
                    FsmUSBComm.AttachUsbOnNormalMode += EnableButtons;
                    FsmUSBComm.transferUSB += DisableButtonsDuringTransfer;
                    FsmUSBComm.imageReceived += Usb_ImageReceived;
                    FsmUSBComm.liveVideoTerminated += Usb_LiveVideoTerminated;
		}
	#endregion CONSTRUCTOR
	private void panelMain_Resize(object sender, EventArgs e)
	{
	}

	public void FormVideoPanel_Resize(object sender, EventArgs e)
	{
		// Resizing is skipped when panelMain is no longer a direct child of this form. Otherwise
		// the panel is set to the form size less 16 by 30, for example 1042x549 becomes 1026x519.
		if (Controls.Contains(panelMain)) {
			panelMain.Size = this.Size + new Size(-16, -30);
		}
	}

		#region PROPERTIES
	public Panel mainPanel { get {return panelMain;} }
	public TabPage tabPage { set { tabPage_ = value; } }

		#endregion PROPERTIES

#region CLICK_EVENT_HANDLER
  /// <summary>
  /// Raised from FormClosing when the user closes the form, just before the form hides itself.
  /// </summary>
  public event EventHandler CloseButtonClicked;
#endregion CLICK_EVENT_HANDLER

#region LOCAL_FUNCTION
/// <summary>
/// On sets the stop text and a blue status label. Off sets the start text and a gray label, and
/// also blanks both live pictures so no old frame stays on screen.
/// </summary>
private void ToggleButtonLabel(bool isOn)
{
if (isOn)
{
btnStartStop.Text = FsmText.BUTTON_STOP_VIDEO;
toolStripStatusVideoLabel.ForeColor = Color.Blue;
}
else
{
btnStartStop.Text = FsmText.BUTTON_START_VIDEO;
toolStripStatusVideoLabel.ForeColor = Color.LightGray;
pictureBoxL.Image = null;
pictureBoxR.Image = null;
}
} //End PrivateFunction

#endregion LOCAL_FUNCTION

#region EVENT_HANDLER
/// <summary>
/// Indexed 0 to 15 by the tag number minus 1, so tag "L,1" goes to pbL[0]. The same index in pbL
/// and pbR forms one row of the sheet.
/// </summary>
private PictureBox[] pbL = new PictureBox[16];//Deklarasi Left Pictureboxes
private PictureBox[] pbR = new PictureBox[16];//Deklarasi Right Pictureboxes

/// <summary>
/// Stays null until Load runs, and EnableButtons and DisableButtonsDuringTransfer return early
/// while it is null.
/// </summary>
private ArrayList keyButtons;

 /// <summary>
 /// Walks panelMain's direct children and one level of nested panels. Buttons deeper than that, or
 /// of a subclass of Button, are not collected, because the code compares exact types.
 /// </summary>
 private void FormVidelPanel_Load(object sender, EventArgs e)
{
FsmUSBComm.isVideoOn = false;
keyButtons = new ArrayList();

foreach (Control c in panelMain.Controls)
{
    if (c.GetType().Equals(typeof(Button)))
    {
        //Set all button look
        Button b = (Button)c;
        b.Font = FsmText.FONT_BUTTON_SHEET_KEY;

        //Attach button Click event
        b.Click += new EventHandler(Button_Click);

        //add to dynamic list
        keyButtons.Add(b);
    }
    else if (c.GetType().Equals(typeof(Panel)))
    {
        //get all button within the panel
        foreach (Control sc in c.Controls)
        {
            if (sc.GetType().Equals(typeof(Button)))
            {
                //Set all button look
                Button b = (Button)sc;
                b.Font = FsmText.FONT_BUTTON_SHEET_KEY;

                //Attach button Click event
                b.Click += new EventHandler(Button_Click);

                //add to dynamic list
                keyButtons.Add(b);
            }
        }
    }
}

// btnStartStop is a direct child, so the loop gave it the key font. This line overrides that font.
btnStartStop.Font = FsmText.FONT_BUTTON_DEFAULT;

//Attach the right click to save the picture
ContextMenuStrip lefBmpVideoMenu = new ContextMenuStrip();
// The strip's own Click is handled, not the item's. A plain click on the live picture also calls
// CopyImage, which finds the target through the strip's Tag.
lefBmpVideoMenu.Items.Add("Copy To the Clipboard");
lefBmpVideoMenu.Tag = this.pictureBoxL;
this.pictureBoxL.ContextMenuStrip = lefBmpVideoMenu;
lefBmpVideoMenu.Click += new EventHandler(CopyImage);
pictureBoxL.Click += new EventHandler(CopyImage);

ContextMenuStrip rightBmpVideoMenu = new ContextMenuStrip();
rightBmpVideoMenu.Items.Add("Copy To the Clipboard");
rightBmpVideoMenu.Tag = this.pictureBoxR;
this.pictureBoxR.ContextMenuStrip = rightBmpVideoMenu;
rightBmpVideoMenu.Click += new EventHandler(CopyImage);
pictureBoxR.Click += new EventHandler(CopyImage);


// The handler ignores its arguments, so nulls are passed. This fits panelMain before the default
// size is recorded.
FormVideoPanel_Resize(null, null);
DefaultWidth = panelMain.Width;
DefaultHeight = panelMain.Height;
}


 private void FormVidelPanel_FormClosing(object sender, FormClosingEventArgs e)
{
FsmUSBComm.isVideoOn = false;
// A user close is cancelled and the form is only hidden, so the same instance can be shown again.
// Other close reasons go ahead. Both paths clear the video flag and the live images.
if (e.CloseReason.Equals(CloseReason.UserClosing)) {
e.Cancel = true;
//ask tab to close
if (CloseButtonClicked != null) {
CloseButtonClicked(this, EventArgs.Empty);
}
this.Hide();
}
pictureBoxL.Image = null;
pictureBoxR.Image = null;
}

    //Keyboard Button Click
    private void Button_Click(Object sender, EventArgs e)
    {
        if (FsmUSBComm.isAttached == false)
        {
            FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, "Data Connection");
            return;
        }
        string tag = (string)((Button)sender).Tag;
        // STARTSTOP only flips the shared flag and the label; no command is sent here. Every other
        // button sends "$" plus its Tag, for example "$MENU", with 1000 as the second argument,
        // and shows the error when that call returns true.
        if (tag.Equals("STARTSTOP"))
        {
            FsmUSBComm.isVideoOn = !FsmUSBComm.isVideoOn;
            ToggleButtonLabel(FsmUSBComm.isVideoOn);
        }
        else if (FsmUSBComm.SendTextAndReceiveResponse("$" + tag, 1000))
        {
            FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, "Data Connection");
        }
    }

#endregion EVENT_HANDLER
             #region Event Handler
             //Private Functions************************************************************
             private void EnableButtons(bool isAttached)
        {
            if (keyButtons == null)
            {
                return;
            }
            DelTouchControl deltouch = null;
            foreach (Button b in keyButtons)
            {
                Button button = b;
                // Invoke runs synchronously on the UI thread, so each button is set before the
                // loop moves on.
                deltouch = delegate() { button.Enabled = isAttached; };
                this.Invoke(deltouch);
            }
        }

        private void DisableButtonsDuringTransfer(bool isTransferring)
        {
            if (keyButtons == null)
            {
                return;
            }
            foreach (Button b in keyButtons)
            {
                b.Enabled = !isTransferring; //disable during transfer
            }
        }

        //Copy image utilities
        private void CopyImage(Object sender, EventArgs e)
        {
            PictureBox target;
            // The sender is either the clicked PictureBox or a ContextMenuStrip whose Tag holds
            // the target box.
            if (sender.GetType().Equals(typeof(PictureBox)))
            {
                target = (PictureBox)sender;
            }
            else target = (PictureBox)(((ContextMenuStrip)sender).Tag);
            if (target.Image != null)
            {
                Clipboard.SetImage(target.Image);
            }
        }

        //Image Received
        private void Usb_ImageReceived(Bitmap bitmap0, Bitmap bitmap1)
        {
            this.Invoke(new DelTouchControl(delegate()
            {
                // Checked: frames are shown as received, with bitmap0 on the left. Unchecked: both
                // bitmaps are turned 180 degrees in place and the sides are swapped, so bitmap1
                // appears on the left.
                if (chkBoxRotation.Checked == true)
                {
                    this.pictureBoxL.Image = bitmap0;
                    this.pictureBoxR.Image = bitmap1;
                }
                else
                {
                    bitmap0.RotateFlip(RotateFlipType.Rotate180FlipNone);
                    bitmap1.RotateFlip(RotateFlipType.Rotate180FlipNone);

                    this.pictureBoxL.Image = bitmap1;
                    this.pictureBoxR.Image = bitmap0;
                }
                return;
            }));
        }

        //Live Video Terminated
        private void Usb_LiveVideoTerminated(object sender, EventArgs e)
        {
            // Resets the shared flag so the button shows the start text again and the live
            // pictures are blanked.
            FsmUSBComm.isVideoOn = false;
            ToggleButtonLabel(FsmUSBComm.isVideoOn);
            return;
        }
        #endregion Event Handler

        #region Key Sheet pictureBox function

        private void SetpPictureBox()
        {
            foreach (Control c in pnlScreen.Controls)
            {
                if (typeof(PictureBox) == c.GetType())
                {
                    PictureBox p = (PictureBox)c;
                    // A tag "R,14" splits into "R" and "14", giving index 13 and pbR[13]. Any side
                    // other than "L" goes to pbR. This reuses the shared tagStr and pBoxIndex
                    // fields, which are left holding the last box enumerated.
                    tagStr = ((string)p.Tag).Split(new Char[] { ',' });
                    pBoxIndex = (int.Parse(tagStr[1]) - 1);
                    if (tagStr[0] == "L")
                    {
                        pbL[pBoxIndex] = p;
                    }
                    else
                    {
                        pbR[pBoxIndex] = p;
                    }
                }
            }
        }

        #region Event Hanlder for Sheet Key Pictureboxes
        public void FormVideoPanel_MouseWheel(object sender, MouseEventArgs e)
        {
            int p_X = e.X;
            int p_Y = e.Y;

            //get extents of pnlBaseScreen within this form
            //X axis
            int Min_X = this.pnlBaseScreen.Left;
            int Max_X = (this.pnlBaseScreen.Left + this.pnlBaseScreen.Width);
            //Y Axis
            int Min_Y = this.pnlBaseScreen.Top;
            int Max_Y = (this.pnlBaseScreen.Top + this.pnlBaseScreen.Height);
            // e.X and e.Y are in form coordinates while pnlBaseScreen's bounds are relative to
            // panelMain. The two agree because panelMain sits at 0,0.
            if (!(Min_X <= p_X && p_X <= Max_X && Min_Y <= p_Y && p_Y <= Max_Y))
            {
                return;
            }

            //get vertical scroll min value and max value
            Min_Y = this.pnlBaseScreen.VerticalScroll.Minimum;
            Max_Y = this.pnlBaseScreen.VerticalScroll.Maximum;

            // The wheel delta is negated, so turning the wheel away from the user scrolls up. For
            // example, Value 300 with Delta 120 gives 180. The result is clamped to the scroll
            // range.
            int t_delta = -e.Delta;
            int t_value = (this.pnlBaseScreen.VerticalScroll.Value + t_delta);

            if ((Min_Y <= t_value) && (t_value <= Max_Y))
            {
                this.pnlBaseScreen.VerticalScroll.Value = t_value;
            }
            else if (Min_Y > t_value) this.pnlBaseScreen.VerticalScroll.Value = Min_Y;
            else if (t_value > Max_Y) this.pnlBaseScreen.VerticalScroll.Value = Max_Y;

            this.pnlBaseScreen.PerformLayout();

        }

        /// <summary>
        /// The row pair of the box last pressed, whichever side was clicked. tagStr keeps that
        /// side, so the menu handlers can pick the clicked box. Both stay null until the first
        /// MouseDown.
        /// </summary>
        private PictureBox ClickPictureBoxL;
        private PictureBox ClickPictureBoxR;
        private string[] tagStr;
        private int pBoxIndex;
        /// <summary>
        /// Runs for every mouse button, including the right-click that precedes the menu's Opening.
        /// Pressing "R,5" stores pbL[4] and pbR[4], with tagStr[0] set to "R".
        /// </summary>
        private void pBox_MouseDown(object sender, MouseEventArgs e)
        {
            //List current pBox
            PictureBox pBoxTo = (PictureBox)sender;
            tagStr = ((string)pBoxTo.Tag).Split(new Char[] { ',' });
            pBoxIndex = (int.Parse(tagStr[1]) - 1);
            ClickPictureBoxL = pbL[pBoxIndex];
            ClickPictureBoxR = pbR[pBoxIndex];
        }

        private void pBox_MouseUp(object sender, MouseEventArgs e)
        {
            // A non-right click while video is on copies both live images into the row stored at
            // MouseDown. Either box in a row captures the full pair. The boxes share the same
            // Image objects as the live pictures.
            if (e.Button != MouseButtons.Right && FsmUSBComm.isVideoOn)
            {
                //List current pBox
                PictureBox pBoxTo = (PictureBox)sender;
                tagStr = ((string)pBoxTo.Tag).Split(new Char[] { ',' });
                pBoxIndex = (int.Parse(tagStr[1]) - 1);
                ClickPictureBoxL.Image = pictureBoxL.Image;
                ClickPictureBoxR.Image = pictureBoxR.Image;
            }
        }

        private void pBox_MouseEnter(object sender, EventArgs e)
        {
            // Clears the 3D border from every other box, so at most one box in the sheet is
            // highlighted.
            foreach (Control c in pnlScreen.Controls)
            {
                if (c.GetType() == typeof(PictureBox))
                {
                    PictureBox p = (PictureBox)c;
                    if (p != sender && p.BorderStyle == BorderStyle.Fixed3D)
                    {
                        p.BorderStyle = BorderStyle.None;
                    }
                }
            }
            PictureBox newpBox = (PictureBox)sender;
            newpBox.BorderStyle = BorderStyle.Fixed3D;
        }

        private void pBox_MouseLeave(object sender, EventArgs e)
        {
            // Mono remakes a PictureBox's window when its border changes and reports a leave while
            // the pointer stays on it; taking it (or re-raising the entered box) flips the border
            // for ever.
            if (((Control)sender).ClientRectangle.Contains(((Control)sender).PointToClient(Control.MousePosition))) return;
            ((PictureBox)sender).BorderStyle = BorderStyle.None;
        }
        #endregion Event Hanlder for Sheet Key Pictureboxes

        #region Event Handler for ContextMenuStrip
        private void CmsBmp_MouseLeave(object sender, EventArgs e)
        {
            // Closes the menu as soon as the pointer leaves it.
            cmsBmp.Close();
        }

        private void CmsBmp_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            PictureBox p;
            // The side comes from the tagStr left by MouseDown. The menu is cancelled when that
            // box has no image, so Save, Copy, Cut and Clear only open on a filled box.
            if (tagStr[0] == "L")
            {
                p = ClickPictureBoxL;
            }
            else
            {
                p = ClickPictureBoxR;
            }

            if (p == null || p.Image == null)
            {
                e.Cancel = true;
            }
        }

        private void CmsTsmiSaveAs_Click(object sender, EventArgs e)
        {
            PictureBox p;
            if (tagStr[0] == "L")
            {
                p = ClickPictureBoxL;
            }
            else
            {
                p = ClickPictureBoxR;
            }
            string filename = null;
            if (p.Image != null)
            {
                filename = FileIO.SaveImageFile("*.jpeg", SavedConfiguration.DirectoryImage, p.Image);
            }
            // A non-null name returned by FileIO.SaveImageFile updates the remembered folder, so
            // the next save starts there.
            if (filename != null)
            {
                SavedConfiguration.DirectoryImage = System.IO.Path.GetDirectoryName(filename);
            }
        }

        private void CmsTsmiCopy_Click(object sender, EventArgs e)
        {
            PictureBox p;
            if (tagStr[0] == "L")
            {
                p = ClickPictureBoxL;
            }
            else
            {
                p = ClickPictureBoxR;
            }
            if (p.Image != null)
            {
                Clipboard.SetImage(p.Image);
            }
        }

        private void CmsTsmiCut_Click(object sender, EventArgs e)
        {
            PictureBox p;
            if (tagStr[0] == "L")
            {
                p = ClickPictureBoxL;
            }
            else
            {
                p = ClickPictureBoxR;
            }
            if (p.Image != null)
            {
                // Copies the image to the clipboard first, then blanks the box.
                Clipboard.SetImage(p.Image);
                p.Image = null;
            }
        }

        private void CmsTsmiClearAll(object sender, EventArgs e)
        {
            // Blanks all 32 sheet boxes, whichever one the menu was opened on.
            foreach (Control c in pnlScreen.Controls)
            {
                if (c.GetType() == typeof(PictureBox))
                {
                    PictureBox p = (PictureBox)c;
                    p.Image = null;
                }
            }
        }

        private void CsmTsmiClear_Click(object sender, EventArgs e)
        {
            PictureBox p;
            if (tagStr[0] == "L")
            {
                p = ClickPictureBoxL;
            }
            else
            {
                p = ClickPictureBoxR;
            }
            if (p.Image != null)
            {
                p.Image = null;
            }
        }
        #endregion EventHandler for ContextMenuStrip

        #endregion Key Sheet PictureBox function

        /// <summary>
        /// Called from the constructor so both live pictures start empty.
        /// </summary>
        private void ClearLiveImages()
        {
            //Image Set
            pictureBoxL.Image = null;
            pictureBoxR.Image = null;
        }
	}
}
