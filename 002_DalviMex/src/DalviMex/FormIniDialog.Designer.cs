namespace DalviMex
{
    partial class FormIniDialog
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.PropertyGrid propertyGrid1;
        private System.Windows.Forms.Button buttonClose;
        private System.Windows.Forms.Button buttonSave;
        internal System.Windows.Forms.Panel mainPanel;
        internal System.Windows.Forms.Panel bottomPanel;
        internal System.Windows.Forms.Panel bottomAccentPanel;
        internal System.Windows.Forms.Panel headerPanel;
        internal System.Windows.Forms.Label pathLabel;
        internal System.Windows.Forms.Label titleLabel;
        internal System.Windows.Forms.Panel headerBorderPanel;

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormIniDialog));
            this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
            this.buttonClose = new System.Windows.Forms.Button();
            this.buttonSave = new System.Windows.Forms.Button();
            this.mainPanel = new System.Windows.Forms.Panel();
            this.bottomPanel = new System.Windows.Forms.Panel();
            this.bottomAccentPanel = new System.Windows.Forms.Panel();
            this.headerPanel = new System.Windows.Forms.Panel();
            this.pathLabel = new System.Windows.Forms.Label();
            this.titleLabel = new System.Windows.Forms.Label();
            this.headerBorderPanel = new System.Windows.Forms.Panel();
            this.mainPanel.SuspendLayout();
            this.bottomPanel.SuspendLayout();
            this.headerPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // propertyGrid1
            // 
            this.propertyGrid1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.propertyGrid1.Location = new System.Drawing.Point(1, 0);
            this.propertyGrid1.Name = ResourceStrings.StringLookup.GetString(4248);
            this.propertyGrid1.Size = new System.Drawing.Size(433, 254);
            this.propertyGrid1.TabIndex = 0;
            this.propertyGrid1.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.propertyGrid1_PropertyValueChanged);
            // 
            // buttonClose
            // 
            this.buttonClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.buttonClose.Location = new System.Drawing.Point(347, 260);
            this.buttonClose.Name = ResourceStrings.StringLookup.GetString(4256);
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 1;
            this.buttonClose.Text = ResourceStrings.StringLookup.GetString(4274);
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // buttonSave
            // 
            this.buttonSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.buttonSave.Location = new System.Drawing.Point(266, 260);
            this.buttonSave.Name = ResourceStrings.StringLookup.GetString(4296);
            this.buttonSave.Size = new System.Drawing.Size(75, 23);
            this.buttonSave.TabIndex = 2;
            this.buttonSave.Text = ResourceStrings.StringLookup.GetString(4314);
            this.buttonSave.UseVisualStyleBackColor = true;
            this.buttonSave.Click += new System.EventHandler(this.buttonSave_Click);
            // 
            // mainPanel
            // 
            this.mainPanel.BackgroundImage = (System.Drawing.Image)resources.GetObject(ResourceStrings.StringLookup.GetString(4336));
            this.mainPanel.Controls.Add(this.propertyGrid1);
            this.mainPanel.Controls.Add(this.buttonClose);
            this.mainPanel.Controls.Add(this.buttonSave);
            this.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainPanel.Font = new System.Drawing.Font(ResourceStrings.StringLookup.GetString(4398), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.mainPanel.Location = new System.Drawing.Point(0, 50);
            this.mainPanel.Name = ResourceStrings.StringLookup.GetString(4418);
            this.mainPanel.Padding = new System.Windows.Forms.Padding(0, 10, 0, 10);
            this.mainPanel.Size = new System.Drawing.Size(434, 296);
            this.mainPanel.TabIndex = 68;
            // 
            // bottomPanel
            // 
            this.bottomPanel.BackgroundImage = (System.Drawing.Image)resources.GetObject(ResourceStrings.StringLookup.GetString(4448));
            this.bottomPanel.Controls.Add(this.bottomAccentPanel);
            this.bottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.bottomPanel.Location = new System.Drawing.Point(0, 346);
            this.bottomPanel.Name = ResourceStrings.StringLookup.GetString(4504);
            this.bottomPanel.Size = new System.Drawing.Size(434, 15);
            this.bottomPanel.TabIndex = 70;
            // 
            // bottomAccentPanel
            // 
            this.bottomAccentPanel.BackgroundImage = (System.Drawing.Image)resources.GetObject(ResourceStrings.StringLookup.GetString(4528));
            this.bottomAccentPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.bottomAccentPanel.Location = new System.Drawing.Point(0, 0);
            this.bottomAccentPanel.Name = ResourceStrings.StringLookup.GetString(4596);
            this.bottomAccentPanel.Size = new System.Drawing.Size(434, 3);
            this.bottomAccentPanel.TabIndex = 0;
            // 
            // headerPanel
            // 
            this.headerPanel.BackgroundImage = (System.Drawing.Image)resources.GetObject(ResourceStrings.StringLookup.GetString(4632));
            this.headerPanel.Controls.Add(this.pathLabel);
            this.headerPanel.Controls.Add(this.titleLabel);
            this.headerPanel.Controls.Add(this.headerBorderPanel);
            this.headerPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.headerPanel.Location = new System.Drawing.Point(0, 0);
            this.headerPanel.Name = ResourceStrings.StringLookup.GetString(4688);
            this.headerPanel.Size = new System.Drawing.Size(434, 50);
            this.headerPanel.TabIndex = 69;
            // 
            // pathLabel
            // 
            this.pathLabel.AutoSize = true;
            this.pathLabel.BackColor = System.Drawing.Color.Transparent;
            this.pathLabel.Font = new System.Drawing.Font(ResourceStrings.StringLookup.GetString(4398), 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.pathLabel.ForeColor = System.Drawing.Color.FromArgb(140, 140, 140);
            this.pathLabel.Location = new System.Drawing.Point(12, 24);
            this.pathLabel.Name = ResourceStrings.StringLookup.GetString(4712);
            this.pathLabel.Size = new System.Drawing.Size(102, 15);
            this.pathLabel.TabIndex = 4;
            this.pathLabel.Text = ResourceStrings.StringLookup.GetString(4740);
            // 
            // titleLabel
            // 
            this.titleLabel.AutoSize = true;
            this.titleLabel.BackColor = System.Drawing.Color.Transparent;
            this.titleLabel.Font = new System.Drawing.Font(ResourceStrings.StringLookup.GetString(4398), 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.titleLabel.ForeColor = System.Drawing.Color.FromArgb(140, 140, 140);
            this.titleLabel.Location = new System.Drawing.Point(12, 9);
            this.titleLabel.Name = ResourceStrings.StringLookup.GetString(4776);
            this.titleLabel.Size = new System.Drawing.Size(239, 15);
            this.titleLabel.TabIndex = 3;
            this.titleLabel.Text = ResourceStrings.StringLookup.GetString(4802);
            // 
            // headerBorderPanel
            // 
            this.headerBorderPanel.BackgroundImage = (System.Drawing.Image)resources.GetObject(ResourceStrings.StringLookup.GetString(4896));
            this.headerBorderPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.headerBorderPanel.Location = new System.Drawing.Point(0, 47);
            this.headerBorderPanel.Name = ResourceStrings.StringLookup.GetString(4958);
            this.headerBorderPanel.Size = new System.Drawing.Size(434, 3);
            this.headerBorderPanel.TabIndex = 0;
            // 
            // FormIniDialog
            // 
            this.Font = new System.Drawing.Font(ResourceStrings.StringLookup.GetString(4398), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(434, 361);
            this.Controls.Add(this.mainPanel);
            this.Controls.Add(this.bottomPanel);
            this.Controls.Add(this.headerPanel);
            this.Icon = (System.Drawing.Icon)resources.GetObject(ResourceStrings.StringLookup.GetString(4988));
            this.MinimumSize = new System.Drawing.Size(450, 400);
            this.Name = ResourceStrings.StringLookup.GetString(5012);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = ResourceStrings.StringLookup.GetString(5042);
            this.Load += new System.EventHandler(this.FormIniDialog_Load);
            this.mainPanel.ResumeLayout(false);
            this.bottomPanel.ResumeLayout(false);
            this.headerPanel.ResumeLayout(false);
            this.headerPanel.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
