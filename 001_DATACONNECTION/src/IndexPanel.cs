/*
 * A panel with two text boxes for a start and an end number, bounded by a minimum and maximum set
 * at construction or by Initialize. Every edit reparses both boxes. On a parse failure the getters
 * report -1 and -2, so callers should check formatError or rangeError before using StartNumber,
 * EndNumber or Count. Initialize and AllRange fill the boxes with the full allowed range, while
 * SetRange writes any values without checking them.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace DATACONNECTION
{
    class IndexPanel : Panel
    {
        Label lblStart;
        Label lblEnd;
        TextBox tbxStart;
        TextBox tbxEnd;
        int MinStartNumber_;
        int MaxEndNumber_;
        int StartNumber_;
        int EndNumber_;
        bool formatError_;

        public int MinStartNumber { get { return MinStartNumber_; } }
        public int MaxEndNumber { get { return MaxEndNumber_; } }
        /// <summary>
        /// The -1 and -2 pair turns a format error into a range error as well: StartNumber -1
        /// exceeds EndNumber -2, and Count is -2 - (-1) + 1 = 0.
        /// </summary>
        public int StartNumber { get { return formatError ? -1 : StartNumber_; } }
        public int EndNumber { get { return formatError ? -2 : EndNumber_; } }
        public int Count { get { return EndNumber - StartNumber + 1; } }
        /// <summary>
        /// With bounds 1 to 2000, start 5 and end 10 give no error and a Count of 6; start 10 and
        /// end 5 is an error.
        /// </summary>
        public bool rangeError { get { return (MinStartNumber_ > StartNumber) || (StartNumber > EndNumber) || (EndNumber > MaxEndNumber_); } }
        /// <summary>
        /// A maximum of zero or below marks the panel as having nothing to select.
        /// </summary>
        public bool IsEnable { get { return (MaxEndNumber > 0); } }
        public bool formatError { get { return formatError_; } }

        // 空き番号 minStart以上maxEnd以下
        public IndexPanel(int minStart, int maxEnd)
        {
            Resize += new EventHandler(IndexPanel_Resize);
            EnabledChanged += new EventHandler(IndexPanel_EnabledChanged);

            lblStart = new Label();
            lblEnd = new Label();
            tbxStart = new TextBox();
            tbxEnd = new TextBox();
            Controls.Add(lblStart); Controls.Add(lblEnd); Controls.Add(tbxStart); Controls.Add(tbxEnd);
            lblStart.Text = FsmText.LABEL_START_NUM; lblStart.Font = FsmText.FONT_LABEL_DEFAULT; lblStart.TextAlign = ContentAlignment.MiddleRight; lblStart.AutoSize = true;
            lblEnd.Text = FsmText.LABEL_END_NUM; lblEnd.Font = FsmText.FONT_LABEL_DEFAULT; lblEnd.TextAlign = ContentAlignment.MiddleRight; lblEnd.AutoSize = true;
            tbxStart.Font = DCVisual.IndexPanel.FONT_LABEL; tbxEnd.Font = DCVisual.IndexPanel.FONT_LABEL;
            tbxStart.TextChanged += new EventHandler(tbx_TextChanged);
            tbxEnd.TextChanged += new EventHandler(tbx_TextChanged);
            
            Initialize(minStart, maxEnd);
            IndexPanel_Resize(null, null);
        }

        void IndexPanel_EnabledChanged(object sender, EventArgs e)
        {
            // The boxes become read-only rather than disabled.
            tbxStart.ReadOnly = !Enabled;
            tbxEnd.ReadOnly = !Enabled;
        }
        void tbx_TextChanged(object sender, EventArgs e)
        {
            try
            {
                // Both boxes are parsed when either one changes. A valid start with a bad end
                // still sets StartNumber_, but formatError_ hides it. On the first fill the start
                // box changes while the end box is still empty, which gives a brief format error
                // that the second assignment clears.
                StartNumber_ = int.Parse(tbxStart.Text);
                EndNumber_ = int.Parse(tbxEnd.Text);
                formatError_ = false;
            }
            catch (FormatException)
            {
                formatError_ = true;
            }
            catch (OverflowException)
            {
                formatError_ = true;
            }
        }
        void IndexPanel_Resize(object sender, EventArgs e)
        {
            tbxStart.Size = DCVisual.IndexPanel.SIZE_TEXTBOX;
            tbxEnd.Size = DCVisual.IndexPanel.SIZE_TEXTBOX;

            //ラベルとTextBoxの位置合わせ
            lblStart.Location = new Point(0, (Height - lblStart.Height) / 2) + DCVisual.IndexPanel.LOCATION_ADJUST;
            // Each box sits just to the right of its label, centred vertically; the end pair
            // starts at half the panel width.
            tbxStart.Location = new Point(lblStart.Right, (Height - tbxStart.Height) / 2);
            lblEnd.Location = new Point(Width / 2, (Height - lblEnd.Height) / 2) + DCVisual.IndexPanel.LOCATION_ADJUST;
            tbxEnd.Location = new Point(lblEnd.Right, (Height - tbxEnd.Height) / 2);
        }
        public void Initialize(int minStart, int maxEnd)
        {
            MinStartNumber_ = minStart;
            MaxEndNumber_ = maxEnd;
            // Resetting the boxes raises TextChanged, which recomputes the parsed values and the
            // error flag.
            AllRange();
        }
        public void SetRange(int start, int end)
        {
            // No bounds check is done here; rangeError reports out-of-range values afterwards.
            tbxStart.Text = start.ToString();
            tbxEnd.Text = end.ToString();
        }
        public void AllRange()
        {
            tbxStart.Text = MinStartNumber.ToString();
            tbxEnd.Text = MaxEndNumber.ToString();
        }
    }
}
