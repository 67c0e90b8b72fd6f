namespace LanbeVik
{
    partial class ScanForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ScanForm));
            this.twain = new Dynamsoft.DotNet.TWAIN.DynamicDotNetTwain();
            this.buttonSnap = new System.Windows.Forms.Button();
            this.buttonSnapNGo = new System.Windows.Forms.Button();
            this.buttonGo = new System.Windows.Forms.Button();
            this.cbxRotateType = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.buttonRemove = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.cbxResolution = new System.Windows.Forms.ComboBox();
            this.pictureBoxScanVideo = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxScanVideo)).BeginInit();
            this.SuspendLayout();
            // 
            // twain
            // 
            this.twain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.twain.AnnotationFillColor = System.Drawing.Color.White;
            this.twain.AnnotationPen = null;
            this.twain.AnnotationTextColor = System.Drawing.Color.Black;
            this.twain.AnnotationTextFont = null;
            this.twain.IfShowCancelDialogWhenImageTransfer = false;
            this.twain.IfThrowException = false;
            this.twain.Location = new System.Drawing.Point(6, 45);
            this.twain.LogLevel = ((short)(0));
            this.twain.Name = "twain";
            this.twain.PDFMarginBottom = ((uint)(0u));
            this.twain.PDFMarginLeft = ((uint)(0u));
            this.twain.PDFMarginRight = ((uint)(0u));
            this.twain.PDFMarginTop = ((uint)(0u));
            this.twain.PDFXConformance = ((uint)(0u));
            this.twain.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.twain.Size = new System.Drawing.Size(408, 235);
            this.twain.TabIndex = 0;
            this.twain.OnTransferError += new Dynamsoft.DotNet.TWAIN.Delegate.OnTransferErrorHandler(this.twain_OnTransferError);
            // 
            // buttonSnap
            // 
            this.buttonSnap.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonSnap.Location = new System.Drawing.Point(6, 285);
            this.buttonSnap.Margin = new System.Windows.Forms.Padding(2);
            this.buttonSnap.Name = "buttonSnap";
            this.buttonSnap.Size = new System.Drawing.Size(69, 20);
            this.buttonSnap.TabIndex = 1;
            this.buttonSnap.Text = "Snap";
            this.buttonSnap.UseVisualStyleBackColor = true;
            this.buttonSnap.Click += new System.EventHandler(this.buttonSnap_Click);
            // 
            // buttonSnapNGo
            // 
            this.buttonSnapNGo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonSnapNGo.Location = new System.Drawing.Point(78, 285);
            this.buttonSnapNGo.Margin = new System.Windows.Forms.Padding(2);
            this.buttonSnapNGo.Name = "buttonSnapNGo";
            this.buttonSnapNGo.Size = new System.Drawing.Size(80, 20);
            this.buttonSnapNGo.TabIndex = 3;
            this.buttonSnapNGo.Text = "Snap'n Go";
            this.buttonSnapNGo.UseVisualStyleBackColor = true;
            this.buttonSnapNGo.Click += new System.EventHandler(this.buttonSnapNGo_Click);
            // 
            // buttonGo
            // 
            this.buttonGo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonGo.Location = new System.Drawing.Point(344, 285);
            this.buttonGo.Margin = new System.Windows.Forms.Padding(2);
            this.buttonGo.Name = "buttonGo";
            this.buttonGo.Size = new System.Drawing.Size(69, 20);
            this.buttonGo.TabIndex = 4;
            this.buttonGo.Text = "Go";
            this.buttonGo.UseVisualStyleBackColor = true;
            this.buttonGo.Click += new System.EventHandler(this.buttonGo_Click);
            // 
            // cbxRotateType
            // 
            this.cbxRotateType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxRotateType.FormattingEnabled = true;
            this.cbxRotateType.Location = new System.Drawing.Point(66, 18);
            this.cbxRotateType.Margin = new System.Windows.Forms.Padding(2);
            this.cbxRotateType.Name = "cbxRotateType";
            this.cbxRotateType.Size = new System.Drawing.Size(71, 21);
            this.cbxRotateType.TabIndex = 7;
            this.cbxRotateType.SelectedIndexChanged += new System.EventHandler(this.cbxRotateType_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 19);
            this.label1.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(47, 13);
            this.label1.TabIndex = 8;
            this.label1.Text = "Rotation";
            // 
            // buttonRemove
            // 
            this.buttonRemove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonRemove.Location = new System.Drawing.Point(334, 12);
            this.buttonRemove.Margin = new System.Windows.Forms.Padding(2);
            this.buttonRemove.Name = "buttonRemove";
            this.buttonRemove.Size = new System.Drawing.Size(80, 20);
            this.buttonRemove.TabIndex = 9;
            this.buttonRemove.Text = "Cancel";
            this.buttonRemove.UseVisualStyleBackColor = true;
            this.buttonRemove.Click += new System.EventHandler(this.buttonRemove_Click);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(161, 19);
            this.label2.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(57, 13);
            this.label2.TabIndex = 11;
            this.label2.Text = "Resolution";
            // 
            // cbxResolution
            // 
            this.cbxResolution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxResolution.FormattingEnabled = true;
            this.cbxResolution.Location = new System.Drawing.Point(221, 18);
            this.cbxResolution.Margin = new System.Windows.Forms.Padding(2);
            this.cbxResolution.Name = "cbxResolution";
            this.cbxResolution.Size = new System.Drawing.Size(91, 21);
            this.cbxResolution.TabIndex = 10;
            this.cbxResolution.SelectedIndexChanged += new System.EventHandler(this.cbxResolution_SelectedIndexChanged);
            // 
            // pictureBoxScanVideo
            // 
            this.pictureBoxScanVideo.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBoxScanVideo.BackColor = System.Drawing.Color.White;
            this.pictureBoxScanVideo.Location = new System.Drawing.Point(6, 45);
            this.pictureBoxScanVideo.Margin = new System.Windows.Forms.Padding(2);
            this.pictureBoxScanVideo.Name = "pictureBoxScanVideo";
            this.pictureBoxScanVideo.Size = new System.Drawing.Size(407, 235);
            this.pictureBoxScanVideo.TabIndex = 2;
            this.pictureBoxScanVideo.TabStop = false;
            this.pictureBoxScanVideo.SizeChanged += new System.EventHandler(this.pictureBoxScanVideo_SizeChanged);
            // 
            // ScanForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(420, 311);
            this.Controls.Add(this.pictureBoxScanVideo);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cbxResolution);
            this.Controls.Add(this.buttonRemove);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cbxRotateType);
            this.Controls.Add(this.buttonGo);
            this.Controls.Add(this.buttonSnapNGo);
            this.Controls.Add(this.buttonSnap);
            this.Controls.Add(this.twain);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "ScanForm";
            this.Opacity = 0D;
            this.Text = "Scanner";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ScanForm_FormClosing);
            this.Load += new System.EventHandler(this.ScanForm_Load);
            this.Shown += new System.EventHandler(this.ScanForm_Shown);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxScanVideo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private Dynamsoft.DotNet.TWAIN.DynamicDotNetTwain twain;
        private System.Windows.Forms.Button buttonSnap;
        private System.Windows.Forms.Button buttonSnapNGo;
        private System.Windows.Forms.Button buttonGo;
        private System.Windows.Forms.ComboBox cbxRotateType;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button buttonRemove;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cbxResolution;
        private System.Windows.Forms.PictureBox pictureBoxScanVideo;
    }
}
