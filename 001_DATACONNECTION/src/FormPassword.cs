/*
 * Shows a password prompt that raises the shared CurrentConfig.userType_ to agent mode when the
 * entered text hashes to ENCRYPT_PW. On a match, OK records it, sets agent mode and the OK result,
 * then closes. Closing runs FormClosing, which clears the box and, unless a match was recorded,
 * resets the user type to normal with a Cancel result. Cancel, a wrong password and any other
 * close therefore all end in normal mode.
 */
using System;
using System.Windows.Forms;
using System.Security.Cryptography;
using System.Text;
using DATACONNECTION.Properties;

namespace DATACONNECTION
{
    public partial class FormPassword : Form
    {
        // 租麦鐐帍瞷寠枮锝挀枮_
        private const string ENCRYPT_PW = "639130FD87706CE2542B24425B14CBF2";

        private bool isPasswordAccepted;

        public FormPassword()
        {
            // The constructor sets Opacity after this call, so 0.3 replaces the designer's 0.5.
            InitializeComponent();
            // 濊杸攨巑玠櫹Х___攎氤럧広攆?
            this.Opacity = 0.3;
        }

        public void FormPassword_Activated(object sender, EventArgs e)
        {
            // 庿忼殛愻尐
            this.textBoxPassword.Focus();
        }

        private void FormPassword_Load(object sender, EventArgs e)
        {
            // 裛锘
            this.textBoxPassword.Text = "";
        }

        private void FormPassword_FormClosing(object sender, FormClosingEventArgs e)
        {
            //殛愻尐
            this.textBoxPassword.Text = "";
            // 氤囁囸犖攎氤럧広攆帎濊杸攨巑玠____
            if (true == isPasswordAccepted)
            {
                return;
            }

            // 仍儷氤囁侚攎氤럧広攆ㄛ幙鲎濊杸攨巑玠櫹Х
            CurrentConfig.userType_ = CurrentConfig.EnUserType.USER_NORMAL;
            this.DialogResult = DialogResult.Cancel;
        }
        /// <summary>
        /// string 甇?
        /// </summary>
        /// <param name="plainString"> 甇?</param>
        /// <returns>string</returns>
        private static string EncryptString(string plainString)
        {
            // 隀?
            MD5CryptoServiceProvider md5 = new MD5CryptoServiceProvider();

            // md5(plainString)
            byte[] encryptData = md5.ComputeHash(Encoding.ASCII.GetBytes(plainString));

            // 氒戓flex
            string encryptString = "";
            foreach (byte t in encryptData)
            {
                // X2 writes each byte as two uppercase hex digits, keeping leading zeros. The
                // 16-byte MD5 therefore becomes 32 characters, matching the uppercase constant
                // under the case-sensitive Equals.
                encryptString += t.ToString("X2");
            }

            return encryptString;
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            // 氤囁囸犖
            if (true == EncryptString(textBoxPassword.Text).Equals(ENCRYPT_PW))
            {
                // This flag is never reset, so any later close of this same form keeps agent mode.
                isPasswordAccepted = true;
                CurrentConfig.userType_ = CurrentConfig.EnUserType.USER_AGENT;
                this.DialogResult = DialogResult.OK;
                MessageBox.Show("Agent Mode Enabled.", "Data Connection");
            }
            Close();
        }

       private void buttonCancell_Click(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
