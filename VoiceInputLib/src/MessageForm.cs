/*
 * A modal dialog that shows one message in a read-only text box and closes with DialogResult.OK
 * when its button is pressed. The constructor stores the text and Load copies it into the box.
 */
using System;
using System.Windows.Forms;

namespace VoiceInputLib
{
    public partial class MessageForm : Form
    {
        private string msg = "";
        public string ShowMessage
        {
            get
            {
                return msg;
            }
            set
            {
                msg = value;
            }
        }

        public MessageForm(string msgSTR)
        {
            InitializeComponent();
            msg = msgSTR;
        }

        private void MessageOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        private void MessageForm_Load(object sender, EventArgs e)
        {
            // Runs only on Load, so a later ShowMessage set changes msg but not the visible text.
            MessageBox.Text = msg;
        }
    }
}
