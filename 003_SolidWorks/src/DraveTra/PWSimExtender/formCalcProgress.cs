/*
 * A result window whose three texts are set from outside through the Time, Auslastung and
 * Koordinaten properties, each reading and writing its label directly. The OK button starts
 * disabled and only closes the form, so callers must enable it through SetButtonEnabled. The
 * labels are AutoSize, so longer texts widen them.
 */
using System;
using System.Windows.Forms;

namespace DraveTra.PWSimExtender
{
    /// <summary>
    /// Summary window shown after a calculation: elapsed time, maximum utilisation and its node.
    /// </summary>
    public partial class formCalcProgress : Form
    {
        public formCalcProgress()
        {
            InitializeComponent();
        }

        public string Time
        {
            get { return lblTime.Text; }
            set { lblTime.Text = value; }
        }

        public string Auslastung
        {
            get { return lblAuslastung.Text; }
            set { lblAuslastung.Text = value; }
        }

        public string Koordinaten
        {
            get { return lblKoordinaten.Text; }
            set { lblKoordinaten.Text = value; }
        }

        public bool SetButtonEnabled
        {
            get { return btnOK.Enabled; }
            set { btnOK.Enabled = value; }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
