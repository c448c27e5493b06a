namespace DraveTra.PWSimExtender
{
    partial class formCalcProgress
    {
        private System.ComponentModel.IContainer components = null;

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
            this.lblTime = new System.Windows.Forms.Label();
            this.lblAuslastung = new System.Windows.Forms.Label();
            this.lblKoordinaten = new System.Windows.Forms.Label();
            this.btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblTime
            // 
            this.lblTime.AutoSize = true;
            this.lblTime.Location = new System.Drawing.Point(12, 12);
            this.lblTime.Name = "lblTime";
            this.lblTime.Size = new System.Drawing.Size(0, 13);
            this.lblTime.TabIndex = 0;
            // 
            // lblAuslastung
            // 
            this.lblAuslastung.AutoSize = true;
            this.lblAuslastung.Location = new System.Drawing.Point(12, 36);
            this.lblAuslastung.Name = "lblAuslastung";
            this.lblAuslastung.Size = new System.Drawing.Size(0, 13);
            this.lblAuslastung.TabIndex = 1;
            // 
            // lblKoordinaten
            // 
            this.lblKoordinaten.AutoSize = true;
            this.lblKoordinaten.Location = new System.Drawing.Point(12, 76);
            this.lblKoordinaten.Name = "lblKoordinaten";
            this.lblKoordinaten.Size = new System.Drawing.Size(0, 13);
            this.lblKoordinaten.TabIndex = 2;
            // 
            // btnOK
            // 
            this.btnOK.Enabled = false;
            this.btnOK.Location = new System.Drawing.Point(437, 100);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 3;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // formCalcProgress
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(524, 135);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.lblKoordinaten);
            this.Controls.Add(this.lblAuslastung);
            this.Controls.Add(this.lblTime);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "formCalcProgress";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Berechnung abgeschlossen";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lblTime;
        private System.Windows.Forms.Label lblAuslastung;
        private System.Windows.Forms.Label lblKoordinaten;
        private System.Windows.Forms.Button btnOK;
    }
}
