/*
 * Two WinForms controls are built here from resource images and strings looked up by number. The
 * first is a form shell with a docked header (title and subtitle over a stripe), a filling content
 * panel and a thin bottom strip. The second is a toolbar whose three image buttons close,
 * maximize-toggle or minimize whatever form is assigned to UsedForm. Until UsedForm is set, the
 * buttons do nothing.
 */
#region

using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

#endregion DalviMex
namespace DalviMex
{
    #region Classes

    public class FormTemplate : Form
    {
        private IContainer components;

        internal Panel ContentPanel;
        internal Panel BottomPanel;
        internal Panel BottomStripe;
        internal Panel HeaderPanel;
        internal Label SubtitleLabel;
        internal Label TitleLabel;
        internal Panel HeaderStripe;

        #region Constructors

        [MethodImpl(MethodImplOptions.NoInlining)]
        public FormTemplate()
        {
            InitializeComponent();
        }

        #endregion Constructors

        /// <summary>
        /// Releases the component container only on explicit disposal, then lets the base form
        /// release its controls.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }

        #region Methods

        /// <summary>
        /// Docking follows reverse add order, so HeaderPanel (50) and BottomPanel (15) claim their
        /// edges before ContentPanel fills the rest. That leaves 262 - 50 - 15 = 197, the height
        /// given to ContentPanel.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormTemplate));
            ContentPanel = new Panel();
            BottomPanel = new Panel();
            BottomStripe = new Panel();
            HeaderPanel = new Panel();
            SubtitleLabel = new Label();
            TitleLabel = new Label();
            HeaderStripe = new Panel();
            BottomPanel.SuspendLayout();
            HeaderPanel.SuspendLayout();
            SuspendLayout();
            ContentPanel.BackgroundImage = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(4336));
            ContentPanel.Dock = DockStyle.Fill;
            ContentPanel.Font = new Font(ResourceStrings.StringLookup.GetString(4398), 8.25f, FontStyle.Regular, GraphicsUnit.Point,
                (byte) 0);
            ContentPanel.Location = new Point(0, 50);
            ContentPanel.Name = ResourceStrings.StringLookup.GetString(4418);
            ContentPanel.Padding = new Padding(0, 10, 0, 10);
            ContentPanel.Size = new Size(284, 197);
            ContentPanel.TabIndex = 65;
            BottomPanel.BackgroundImage = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(4448));
            BottomPanel.Controls.Add(BottomStripe);
            BottomPanel.Dock = DockStyle.Bottom;
            BottomPanel.Location = new Point(0, 247);
            BottomPanel.Name = ResourceStrings.StringLookup.GetString(4504);
            BottomPanel.Size = new Size(284, 15);
            BottomPanel.TabIndex = 67;
            BottomStripe.BackgroundImage = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(4528));
            BottomStripe.Dock = DockStyle.Top;
            BottomStripe.Location = new Point(0, 0);
            BottomStripe.Name = ResourceStrings.StringLookup.GetString(4596);
            BottomStripe.Size = new Size(284, 3);
            BottomStripe.TabIndex = 0;
            HeaderPanel.BackgroundImage = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(4632));
            HeaderPanel.Controls.Add(SubtitleLabel);
            HeaderPanel.Controls.Add(TitleLabel);
            HeaderPanel.Controls.Add(HeaderStripe);
            HeaderPanel.Dock = DockStyle.Top;
            HeaderPanel.Location = new Point(0, 0);
            HeaderPanel.Name = ResourceStrings.StringLookup.GetString(4688);
            HeaderPanel.Size = new Size(284, 50);
            HeaderPanel.TabIndex = 66;
            SubtitleLabel.AutoSize = true;
            SubtitleLabel.BackColor = Color.Transparent;
            SubtitleLabel.Font = new Font(ResourceStrings.StringLookup.GetString(4398), 9f, FontStyle.Regular, GraphicsUnit.Point,
                (byte) 0);
            SubtitleLabel.ForeColor = Color.FromArgb(140, 140, 140);
            SubtitleLabel.Location = new Point(12, 24);
            SubtitleLabel.Name = ResourceStrings.StringLookup.GetString(4712);
            SubtitleLabel.Size = new Size(102, 15);
            SubtitleLabel.TabIndex = 4;
            SubtitleLabel.Text = ResourceStrings.StringLookup.GetString(4740);
            TitleLabel.AutoSize = true;
            TitleLabel.BackColor = Color.Transparent;
            TitleLabel.Font = new Font(ResourceStrings.StringLookup.GetString(4398), 9f, FontStyle.Regular, GraphicsUnit.Point,
                (byte) 0);
            TitleLabel.ForeColor = Color.FromArgb(140, 140, 140);
            TitleLabel.Location = new Point(12, 9);
            TitleLabel.Name = ResourceStrings.StringLookup.GetString(4776);
            TitleLabel.Size = new Size(102, 15);
            TitleLabel.TabIndex = 3;
            TitleLabel.Text = ResourceStrings.StringLookup.GetString(4740);
            HeaderStripe.BackgroundImage = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(4896));
            HeaderStripe.Dock = DockStyle.Bottom;
            HeaderStripe.Location = new Point(0, 47);
            HeaderStripe.Name = ResourceStrings.StringLookup.GetString(4958);
            HeaderStripe.Size = new Size(284, 3);
            HeaderStripe.TabIndex = 0;
            Font = new Font(ResourceStrings.StringLookup.GetString(4398), 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0);
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            BackgroundImage = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(23654));
            ClientSize = new Size(284, 262);
            Controls.Add(ContentPanel);
            Controls.Add(BottomPanel);
            Controls.Add(HeaderPanel);
            Icon = (Icon) resources.GetObject(ResourceStrings.StringLookup.GetString(4988));
            Name = ResourceStrings.StringLookup.GetString(23700);
            StartPosition = FormStartPosition.CenterScreen;
            Text = ResourceStrings.StringLookup.GetString(23728);
            BottomPanel.ResumeLayout(false);
            HeaderPanel.ResumeLayout(false);
            HeaderPanel.PerformLayout();
            ResumeLayout(false);
        }

        #endregion Methods
    }


    public class CustomFormToolbar : UserControl
    {
        /// <summary>
        /// Target form for every button; each click handler returns early while it is null.
        /// </summary>
        private Form usedForm;
        private IContainer components;
        internal CustomImageButton CloseButton;
        internal CustomImageButton MaximizeButton;
        internal CustomImageButton MinimizeButton;

        #region Properties

        public Form UsedForm
        {
            [MethodImpl(MethodImplOptions.NoInlining)] get { return usedForm; }
            [MethodImpl(MethodImplOptions.NoInlining)] set
            {
                usedForm = value;
                // A null form leaves both buttons visible. Otherwise each button follows the
                // form's box flag, so a form with MaximizeBox false hides the maximize button. The
                // close button is never hidden here.
                MaximizeButton.Visible = usedForm == null || usedForm.MaximizeBox;
                MinimizeButton.Visible = usedForm == null || usedForm.MinimizeBox;
            }
        }

        #endregion Properties

        #region Constructors

        [MethodImpl(MethodImplOptions.NoInlining)]
        public CustomFormToolbar()
        {
            InitializeComponent();
            // The constructor always finds usedForm null, since a field can only be set after
            // construction, so this return always runs and both buttons start visible; the UsedForm
            // setter hides them as the form's MaximizeBox and MinimizeBox say.
            if (usedForm == null) return;
            if (!usedForm.MaximizeBox)
                MaximizeButton.Visible = false;
            if (!usedForm.MinimizeBox)
                MinimizeButton.Visible = false;
        }

        #endregion Constructors

        #region Methods

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void CloseButton_Click(object sender, EventArgs e)
        {
            if (usedForm == null) return;
            usedForm.Close();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        private void MaximizeButton_Click(object sender, EventArgs e)
        {
            if (usedForm == null) return;
            // Only Maximized goes back to Normal; Normal and Minimized both go to Maximized.
            if (usedForm.WindowState == FormWindowState.Maximized)
                usedForm.WindowState = FormWindowState.Normal;
            else usedForm.WindowState = FormWindowState.Maximized;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void MinimizeButton_Click(object sender, EventArgs e)
        {
            if (usedForm == null) return;
            usedForm.WindowState = FormWindowState.Minimized;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }


        /// <summary>
        /// The buttons sit at x 3, 21 and 39, each 12 wide with 6-pixel gaps, inside the 54-wide
        /// control. BeginInit/EndInit bracket their setup.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(CustomFormToolbar));
            CloseButton = new CustomImageButton();
            MaximizeButton = new CustomImageButton();
            MinimizeButton = new CustomImageButton();
            ((ISupportInitialize) CloseButton).BeginInit();
            ((ISupportInitialize) MaximizeButton).BeginInit();
            ((ISupportInitialize) MinimizeButton).BeginInit();
            SuspendLayout();
            CloseButton.Image = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(23752));
            CloseButton.ImageHover = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(23786));
            CloseButton.ImageNormal = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(23830));
            CloseButton.Location = new Point(39, 3);
            CloseButton.Name = ResourceStrings.StringLookup.GetString(23876);
            CloseButton.Size = new Size(12, 12);
            CloseButton.SizeMode = PictureBoxSizeMode.AutoSize;
            CloseButton.TabIndex = 5;
            CloseButton.TabStop = false;
            CloseButton.Click += CloseButton_Click;
            MaximizeButton.Image = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(23898));
            MaximizeButton.ImageHover = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(23938));
            MaximizeButton.ImageNormal = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(23988));
            MaximizeButton.Location = new Point(21, 3);
            MaximizeButton.Name = ResourceStrings.StringLookup.GetString(24040);
            MaximizeButton.Size = new Size(12, 12);
            MaximizeButton.SizeMode = PictureBoxSizeMode.AutoSize;
            MaximizeButton.TabIndex = 6;
            MaximizeButton.TabStop = false;
            MaximizeButton.Click += MaximizeButton_Click;
            MinimizeButton.Image = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(24068));
            MinimizeButton.ImageHover = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(24108));
            MinimizeButton.ImageNormal = (Image) resources.GetObject(ResourceStrings.StringLookup.GetString(24158));
            MinimizeButton.Location = new Point(3, 3);
            MinimizeButton.Name = ResourceStrings.StringLookup.GetString(24210);
            MinimizeButton.Size = new Size(12, 12);
            MinimizeButton.SizeMode = PictureBoxSizeMode.AutoSize;
            MinimizeButton.TabIndex = 7;
            MinimizeButton.TabStop = false;
            MinimizeButton.Click += MinimizeButton_Click;
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(MinimizeButton);
            Controls.Add(MaximizeButton);
            Controls.Add(CloseButton);
            Margin = new Padding(5);
            Name = ResourceStrings.StringLookup.GetString(24238);
            Size = new Size(54, 18);
            ((ISupportInitialize) CloseButton).EndInit();
            ((ISupportInitialize) MaximizeButton).EndInit();
            ((ISupportInitialize) MinimizeButton).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion Methods
    }

    #endregion Classes
}
