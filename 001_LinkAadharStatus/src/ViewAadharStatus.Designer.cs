namespace LinkAadharStatus
{
    partial class ViewAadharStatus
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ViewAadharStatus));
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.btnSource = new System.Windows.Forms.Button();
            this.txtExcelFilePath = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.btnAadharPanValidate = new System.Windows.Forms.Button();
            this.lblInternetConnection = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // webBrowser1
            // 
            this.webBrowser1.Location = new System.Drawing.Point(1, 145);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.Size = new System.Drawing.Size(960, 519);
            this.webBrowser1.TabIndex = 0;
            this.webBrowser1.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.webBrowser1_DocumentCompleted);
            // 
            // btnSource
            // 
            this.btnSource.BackColor = System.Drawing.Color.Transparent;
            this.btnSource.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnSource.BackgroundImage")));
            this.btnSource.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.btnSource.FlatAppearance.BorderSize = 0;
            this.btnSource.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSource.ForeColor = System.Drawing.Color.Black;
            this.btnSource.Location = new System.Drawing.Point(826, 12);
            this.btnSource.Name = "btnSource";
            this.btnSource.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnSource.Size = new System.Drawing.Size(86, 34);
            this.btnSource.TabIndex = 213;
            this.btnSource.Text = "Browse";
            this.btnSource.UseVisualStyleBackColor = false;
            this.btnSource.Click += new System.EventHandler(this.btnSource_Click);
            // 
            // txtExcelFilePath
            // 
            this.txtExcelFilePath.BackColor = System.Drawing.Color.WhiteSmoke;
            this.txtExcelFilePath.Enabled = false;
            this.txtExcelFilePath.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtExcelFilePath.Location = new System.Drawing.Point(213, 19);
            this.txtExcelFilePath.Name = "txtExcelFilePath";
            this.txtExcelFilePath.Size = new System.Drawing.Size(598, 21);
            this.txtExcelFilePath.TabIndex = 212;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(106, 23);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(60, 13);
            this.label1.TabIndex = 216;
            this.label1.Text = "Source File";
            // 
            // btnAadharPanValidate
            // 
            this.btnAadharPanValidate.BackColor = System.Drawing.Color.Transparent;
            this.btnAadharPanValidate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.btnAadharPanValidate.FlatAppearance.BorderSize = 0;
            this.btnAadharPanValidate.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAadharPanValidate.ForeColor = System.Drawing.Color.Black;
            this.btnAadharPanValidate.Location = new System.Drawing.Point(399, 90);
            this.btnAadharPanValidate.Name = "btnAadharPanValidate";
            this.btnAadharPanValidate.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnAadharPanValidate.Size = new System.Drawing.Size(197, 34);
            this.btnAadharPanValidate.TabIndex = 220;
            this.btnAadharPanValidate.Text = "Aadhar Pan Validate";
            this.btnAadharPanValidate.UseVisualStyleBackColor = false;
            this.btnAadharPanValidate.Click += new System.EventHandler(this.btnAadharPanValidate_Click);
            // 
            // lblInternetConnection
            // 
            this.lblInternetConnection.AutoSize = true;
            this.lblInternetConnection.Location = new System.Drawing.Point(210, 154);
            this.lblInternetConnection.Name = "lblInternetConnection";
            this.lblInternetConnection.Size = new System.Drawing.Size(0, 13);
            this.lblInternetConnection.TabIndex = 221;
            // 
            // lblStatus
            // 
            this.lblStatus.AutoSize = true;
            this.lblStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblStatus.Location = new System.Drawing.Point(109, 67);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(0, 13);
            this.lblStatus.TabIndex = 222;
            // 
            // ViewAadharStatus
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(963, 666);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.lblInternetConnection);
            this.Controls.Add(this.btnAadharPanValidate);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnSource);
            this.Controls.Add(this.txtExcelFilePath);
            this.Controls.Add(this.webBrowser1);
            this.Name = "ViewAadharStatus";
            this.Text = "View Aadhar Status";
            this.Load += new System.EventHandler(this.ViewAadharStatus_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.WebBrowser webBrowser1;

        public System.Windows.Forms.Button btnSource;
        internal System.Windows.Forms.TextBox txtExcelFilePath;
        private System.Windows.Forms.Label label1;
        public System.Windows.Forms.Button btnAadharPanValidate;
        private System.Windows.Forms.Label lblInternetConnection;
        private System.Windows.Forms.Label lblStatus;
    }
}
