using System;
using System.Collections.Concurrent;
using System.ComponentModel;
using System.Windows.Forms;

namespace DraveTra.PWSimExtender
{
    /// <summary>
    /// Runs the work hooked to bw.DoWork once the form is shown, shows its progress and closes when
    /// the work ends; errors collected by the work are shown then.
    /// </summary>
    public partial class FormProgress : Form
    {
        public ConcurrentBag<string> Errors = new ConcurrentBag<string>();

        public FormProgress()
        {
            InitializeComponent();
        }

        private void FormProgress_Shown(object sender, EventArgs e)
        {
            bw.RunWorkerAsync();
        }

        private void bw_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            progressBar1.Value = Math.Max(progressBar1.Minimum, Math.Min(progressBar1.Maximum, e.ProgressPercentage));
        }

        private void bw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
                Errors.Add(e.Error.Message);
            if (!Errors.IsEmpty)
                MessageBox.Show(this, string.Join("\n\n", Errors.ToArray()), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            bw.CancelAsync();
        }
    }
}
