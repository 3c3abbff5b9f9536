/*
 * A modal date picker that lets the user choose one day. The constructor takes the bounds as
 * yyyyMMdd integers and the initial date as parseable text, applies them to the calendar and
 * limits selection to a single day. The Load handler then selects the initial date and sizes the
 * form around the calendar. Clicking a date or pressing Enter sets DialogResult to OK and closes
 * the form, after which the caller reads the chosen day from resultValue.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DATACONNECTION
{
    public class FormDateInput : Form
    {
        public string resultValue
        {
            get
            {
                return mCld.SelectionStart.ToString("yyyy/MM/dd");
            }
        }

        public DateTime currentValue_;

        private IContainer components;
        private MonthCalendar mCld;

        public FormDateInput(Int32 min, Int32 max, string value)
        {
            InitializeComponent();
            this.Load += new EventHandler(this.FormCalender_Load);
            this.mCld.DateSelected += new DateRangeEventHandler(this.cld_DateSelected);
            this.mCld.KeyDown += new KeyEventHandler(this.cld_KeyDown);

            mCld.MinDate = IntToDateTime(min);
            mCld.MaxDate = IntToDateTime(max);
            // Parsed with the current culture, and it throws if the text is not a date. The Load
            // handler later passes this value to SetDate, so IsValueInRange lets a caller test it
            // against the bounds first.
            currentValue_ = DateTime.Parse(value);
            mCld.MaxSelectionCount = 1;
        }

        public bool IsValueInRange()
        {
            // Both sides become yyyyMMdd integers, so the time of day is dropped: a value late on
            // the MaxDate day still counts as in range.
            Int32 current = DateTimeToInt(currentValue_);
            return (DateTimeToInt(mCld.MinDate) <= current) && (current <= DateTimeToInt(mCld.MaxDate));
        }

        private void FormCalender_Load(object sender, EventArgs e)
        {
            mCld.SetDate(currentValue_);
            this.Width = mCld.Width + 20;
            this.Height = mCld.Height + 35;
        }

        private void cld_KeyDown(object sender, KeyEventArgs e)
        {
            // Only Return confirms; any other key is left to the calendar's own navigation.
            if (e.KeyCode != Keys.Return) return;
            DialogResult = DialogResult.OK;
            this.Close();
        }

        private void cld_DateSelected(object sender, DateRangeEventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            Close();
        }

        #region クラスメソッド
        /// <summary>
        /// 西暦日時をDateTime型に変換する
        /// </summary>
        /// <param name="intDate"></param>
        /// <returns></returns>
        private static DateTime IntToDateTime(Int32 intDate)
        {
            // Needs an eight-digit value: 12345678 becomes 123456/78 and then 1234/56/78.
            // Inserting at index 6 first keeps index 4 from shifting.
            return DateTime.Parse(intDate.ToString().Insert(6, "/").Insert(4, "/"));
        }

        /// <summary>
        /// DateTimeをInt32に変換する
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        private static Int32 DateTimeToInt(DateTime date)
        {
            return Int32.Parse(date.ToString("yyyyMMdd"));
        }
        #endregion

        #region コンポーネント

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.mCld = new MonthCalendar();
            this.SuspendLayout();
            // 
            // mCld
            // 
            this.mCld.Font = new Font("Arial", 11.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.mCld.Location = new Point(7, 2);
            this.mCld.Margin = new Padding(22, 20, 22, 20);
            this.mCld.Name = "mCld";
            this.mCld.TabIndex = 0;
            // 
            // FormCalender
            // 
            this.AutoScaleDimensions = new SizeF(14F, 27F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.White;
            this.ClientSize = new Size(159, 208);
            this.Controls.Add(this.mCld);
            this.Font = new Font("MS UI Gothic", 20.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(128)));
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Margin = new Padding(6, 7, 6, 7);
            this.MaximizeBox = false;
            this.Name = "FormCalender";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Calender";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
