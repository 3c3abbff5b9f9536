/*
 * A dialog for choosing a whole-number parameter with a track bar whose positions count steps up
 * from the definition's min. The constructor turns the given text into a number with
 * ReplaceTextToValue and places the thumb. From then on each move of the thumb recomputes
 * currentValue_ and relabels it, and resultValue turns the number back into the mode's text with
 * ReplaceValueToText. If the text is not a number, the value is set below min and the constructor
 * returns early, so the label stays empty and IsValueInRange reports false.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DATACONNECTION
{
    /// <summary>
    /// Numeric input dialog. The slider moves from min to max of the definition in steps of its
    /// increment; the value is shown as the grid shows it for the mode, with the unit.
    /// </summary>
    public class FormSliderInput : Form
    {
        public string resultValue
        {
            get
            {
                return definition_.ReplaceValueToText(currentValue_.ToString(), mode_);
            }
        }

        private ParameterDefinition definition_;
        private string mode_;
        private int currentValue_;
        private readonly int step_;

        private TrackBar trbValue;
        private Label lblValue;
        private Button btnOK;
        private Button btnCancel;

        public FormSliderInput(ParameterDefinition definition, string mode, string value)
        {
            InitializeComponent();
            definition_ = definition;
            mode_ = mode;
            // A zero or negative increment becomes 1, so the divisions below never divide by zero.
            step_ = Math.Max(1, definition.increment);
            trbValue.Minimum = 0;
            // The truncating division drops a part step: with min 10, max 100 and increment 20,
            // the maximum is 90/20 = 4, so the positions give 10, 30, 50, 70 and 90, and 100
            // cannot be reached.
            trbValue.Maximum = Math.Max(0, (definition.max - definition.min) / step_);
            // This is hooked before Value is set, so placing the thumb recomputes the value from
            // its position. In the example, 55 goes to position 2 and becomes 50. A value at
            // position 0 fires no event and keeps its raw number.
            trbValue.ValueChanged += new EventHandler(this.trbValue_ValueChanged);
            try
            {
                currentValue_ = Int32.Parse(definition.ReplaceTextToValue(value, mode));
            }
            catch
            {
                // Not a number: out of range, so IsValueInRange keeps the dialog closed.
                currentValue_ = definition.min - 1;
                return;
            }
            if (IsValueInRange())
            {
                trbValue.Value = (currentValue_ - definition.min) / step_;
            }
            ShowValue();
        }

        public bool IsValueInRange()
        {
            return (definition_.min <= currentValue_) && (currentValue_ <= definition_.max);
        }

        private void trbValue_ValueChanged(object sender, EventArgs e)
        {
            currentValue_ = definition_.min + trbValue.Value * step_;
            ShowValue();
        }

        private void ShowValue()
        {
            lblValue.Text = resultValue + " " + definition_.unit;
        }

        #region コンポーネント

        private void InitializeComponent()
        {
            this.trbValue = new TrackBar();
            this.lblValue = new Label();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            // 
            // trbValue
            // 
            this.trbValue.Location = new Point(10, 40);
            this.trbValue.Name = "trbValue";
            this.trbValue.Size = new Size(280, 45);
            this.trbValue.TabIndex = 0;
            this.trbValue.TickStyle = TickStyle.None;
            // 
            // lblValue
            // 
            this.lblValue.Font = new Font("Arial", 12F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblValue.Location = new Point(10, 10);
            this.lblValue.Name = "lblValue";
            this.lblValue.Size = new Size(280, 25);
            this.lblValue.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Location = new Point(60, 90);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(80, 28);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(160, 90);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(80, 28);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            // 
            // FormSliderInput
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.BackColor = Color.White;
            this.ClientSize = new Size(300, 128);
            this.Controls.Add(this.trbValue);
            this.Controls.Add(this.lblValue);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Font = new Font("Arial", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormSliderInput";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Input";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
