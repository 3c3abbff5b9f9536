/*
 * A strip of five buttons whose visibility is fixed by a mask given at construction. The visible
 * buttons are packed against the right edge on every resize. Hidden buttons stay in the array, so
 * indexes 0 to 4 keep the same roles in AddEventHandler, ChangeLabel and EnableButtons.
 * EnableButtons and DisableButtons run their changes through Invoke, so worker threads can call
 * them once the panel's handle exists.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace DATACONNECTION
{
    //データコネクションで使用するボタンを配置するパネル
    class ButtonPanel : Panel
    {
        public Button[] buttons_;
        /// <summary>
        /// Must hold at least five entries. A false entry hides that button for the panel's life,
        /// and EnableButtons never enables it again.
        /// </summary>
        private bool[] mask_;
        /// <summary>
        /// Counts only the visible buttons; zero makes the resize handler skip layout.
        /// </summary>
        private int numberOfButton_;  //使用するボタンの数
        /// <summary>
        /// Read on each resize, so a change takes effect at the next layout.
        /// </summary>
        public int buttonWidth = 100;

        public ButtonPanel(bool[] enable)
        {
            Resize += new EventHandler(ButtonPanel_Resize);
            BorderStyle = BorderStyle.None;

            buttons_ = new Button[5];
            mask_ = enable;
            for (int i = 0; i < buttons_.Length; i++)
            {
                buttons_[i] = new Button();
                Controls.Add(buttons_[i]);
                buttons_[i].Font = FsmText.FONT_BUTTON_DEFAULT;
            }
            buttons_[0].Text = FsmText.BUTTON_UPLOAD;
            buttons_[1].Text = FsmText.BUTTON_DOWNLOAD;
            buttons_[2].Text = FsmText.BUTTON_OPEN;
            buttons_[3].Text = FsmText.BUTTON_SAVE;
            buttons_[4].Text = FsmText.BUTTON_EXCEL;

            numberOfButton_ = buttons_.Length;
            for (int i = 0; i < buttons_.Length; i++)
            {
                if (!mask_[i])
                {
                    buttons_[i].Text = "";
                    buttons_[i].Visible = false;
                    numberOfButton_--;
                }
                buttons_[i].Enabled = false;
            }
            // After every button is disabled, index 2 alone starts enabled, before any data or
            // device is present. It stays hidden if its mask entry is false.
            buttons_[2].Enabled = true;

            ButtonPanel_Resize(null, null);
        }
        void ButtonPanel_Resize(object sender, EventArgs e)
        {
            if (numberOfButton_ <= 0) return;

            // Walks from the last button to the first, so the highest index ends at the right
            // edge; n counts the visible buttons already placed. With Width 500 and buttonWidth
            // 100, button 4 goes to x 397 and button 3 to x 293. A hidden button gets the slot of
            // the next visible one, because n is not increased for it.
            int n = 0;
            for (int i = buttons_.Length - 1; i >= 0; i--)
            {
                buttons_[i].Size = new Size(buttonWidth, Height - 2);
                buttons_[i].Location = new Point(Width - (n + 1) * (buttons_[i].Width + 4), 0) + new Size(1, 1);
                if (buttons_[i].Visible) n++;
            }
        }
        public void AddEventHandler(EventHandler[] handler)
        {
            // A shorter array is ignored silently; handler[i] goes to button i.
            if (handler.Length >= buttons_.Length)
                for (int i = 0; i < buttons_.Length; i++)
                    buttons_[i].Click += handler[i];
        }
        public void EnableButtons(bool dataReady)
        {
            Invoke((DelTouchControl)delegate()
                   {
                       // Upload needs its mask entry set, an attached USB device and data ready.
                       // Download needs only its mask entry and the device.
                       buttons_[0].Enabled = mask_[0] && (FsmUSBComm.isAttached) && dataReady;
                       buttons_[1].Enabled = mask_[1] && FsmUSBComm.isAttached;
                       buttons_[2].Enabled = mask_[2];
                       buttons_[3].Enabled = mask_[3];
                       buttons_[4].Enabled = mask_[4];
                   }
                   );
        }
        public void DisableButtons()
        {
            Invoke(new DelTouchControl(() =>
                   {
                       for (int i = 0; i < buttons_.Length; i++)
                           buttons_[i].Enabled = false;
                   }
            ));
        }
        public void ChangeLabel(string[] labels)
        {
            // labels must have at least five entries; a null or empty entry keeps the current
            // text.
            for (int i = 0; i < 5; i++)
                if (labels[i] != null && labels[i] != "")
                    buttons_[i].Text = labels[i];
        }
    }
}
