/*
 * A message dialog built in code. The constructor sets the title, the message and an optional
 * checkbox, then shows a button set chosen from a MessageBoxButtons value. Each button carries a
 * DialogResult from the designer part, so a click closes a ShowDialog call with OK, Yes, No or
 * Cancel. The checkbox state can be read afterwards through CheckboxChecked. The text properties
 * map straight onto the designer's label, checkbox and buttons, so callers can relabel them after
 * construction.
 */
using System;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace DalviMex
{
    public partial class MessageForm : Form
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public MessageForm(string title, string text, bool showcheck, bool ischecked, MessageBoxButtons btns = MessageBoxButtons.OK)
        {
            InitializeComponent();

            this.Text = title;
            this.MessageText = text;
            // This only ever switches the checkbox on; when showcheck is false, its visibility
            // stays as the designer resources left it.
            if (showcheck)
                this.checkBox1.Visible = showcheck;
            // Applied regardless of showcheck, so a hidden checkbox can still report a checked
            // state.
            this.CheckboxChecked = ischecked;
            // The four buttons share one flow panel, so hiding some lets the visible ones close
            // up. Values outside these four cases, such as RetryCancel, leave every button at its
            // designer visibility.
            switch (btns)
            {
                case MessageBoxButtons.OK:
                    this.OKBtn.Visible = true;
                    this.YesBtn.Visible = false;
                    this.NoBtn.Visible = false;
                    this.CancelBtn.Visible = false;
                    break;
                case MessageBoxButtons.OKCancel:
                    this.OKBtn.Visible = true;
                    this.CancelBtn.Visible = true;
                    this.YesBtn.Visible = false;
                    this.NoBtn.Visible = false;
                    break;
                case MessageBoxButtons.YesNo:
                    this.YesBtn.Visible = true;
                    this.NoBtn.Visible = true;
                    this.CancelBtn.Visible=false;
                    this.OKBtn.Visible = false;
                    break;
                case MessageBoxButtons.YesNoCancel:
                    this.YesBtn.Visible = true;
                    this.NoBtn.Visible = true;
                    this.CancelBtn.Visible = true;
                    this.OKBtn.Visible = false;
                    break;
            }
    
        }

        public string MessageText
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get => this.okLabel.Text;
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => this.okLabel.Text = value;
        }

        /// <summary>
        /// CheckboxText has no constructor parameter; set it after construction to label the
        /// checkbox.
        /// </summary>
        public string CheckboxText
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get => this.checkBox1.Text;
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => this.checkBox1.Text = value;
        }

        public bool CheckboxChecked
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get => this.checkBox1.Checked;
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => this.checkBox1.Checked = value;
        }

        /// <summary>
        /// These change the button captions only; the DialogResult each button returns is fixed by
        /// the designer and is not affected by relabeling.
        /// </summary>
        public string ButtonOKText
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get => this.OKBtn.Text;
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => this.OKBtn.Text = value;
        }

        public string ButtonYESText
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get => this.YesBtn.Text;
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => this.YesBtn.Text = value;
        }

        public string ButtonNOText
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get => this.NoBtn.Text;
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => this.NoBtn.Text = value;
        }

        public string ButtonCANCELText
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get => this.CancelBtn.Text;
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => this.CancelBtn.Text = value;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void OKBtn_Click(object sender, EventArgs e)
        {

        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void checkBox1_CheckedChanged(object sender, EventArgs e)
        {

        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void okLabel_Click(object sender, EventArgs e)
        {

        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void MessageForm_Load(object sender, EventArgs e)
        {

        }
    }

}
