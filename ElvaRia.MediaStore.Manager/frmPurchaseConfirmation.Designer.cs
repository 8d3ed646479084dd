namespace ElvaRia.MediaStore.Manager
{
    partial class frmPurchaseConfirmation
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Windows Form Designer generated code
        private System.Windows.Forms.Label lblGlobalId;
        private System.Windows.Forms.Label lblPrice;
        private System.Windows.Forms.Label lblFileSize;
        private System.Windows.Forms.Label lblPurchaseOrder;
        private System.Windows.Forms.TextBox txtPurchaseOrder;
        private System.Windows.Forms.Button btnConfirm;
        private System.Windows.Forms.Button btnDecline;
        private System.Windows.Forms.LinkLabel lnkTermsOfSale;
        private System.Windows.Forms.Label lblGlobalIdValue;
        private System.Windows.Forms.Label lblPriceValue;
        private System.Windows.Forms.Label lblFileSizeValue;
        private System.Windows.Forms.Label lblUserMessage;
        private System.Windows.Forms.PictureBox picLogo;
        private System.Windows.Forms.Label lblHorizontalRule;
        private System.Windows.Forms.Label lblSeriesTitle;
        private System.Windows.Forms.Label lblOptional;
        private System.Windows.Forms.LinkLabel lnkQuestionMark;
        private System.Windows.Forms.ToolTip tipPurchaseConfirmation;
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPurchaseConfirmation));
            this.lblGlobalId = new System.Windows.Forms.Label();
            this.lblPrice = new System.Windows.Forms.Label();
            this.lblFileSize = new System.Windows.Forms.Label();
            this.txtPurchaseOrder = new System.Windows.Forms.TextBox();
            this.lblPurchaseOrder = new System.Windows.Forms.Label();
            this.btnConfirm = new System.Windows.Forms.Button();
            this.btnDecline = new System.Windows.Forms.Button();
            this.lblUserMessage = new System.Windows.Forms.Label();
            this.lnkTermsOfSale = new System.Windows.Forms.LinkLabel();
            this.lblGlobalIdValue = new System.Windows.Forms.Label();
            this.lblPriceValue = new System.Windows.Forms.Label();
            this.lblFileSizeValue = new System.Windows.Forms.Label();
            this.picLogo = new System.Windows.Forms.PictureBox();
            this.lblHorizontalRule = new System.Windows.Forms.Label();
            this.lblSeriesTitle = new System.Windows.Forms.Label();
            this.lblOptional = new System.Windows.Forms.Label();
            this.lnkQuestionMark = new System.Windows.Forms.LinkLabel();
            this.tipPurchaseConfirmation = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // lblGlobalId
            // 
            this.lblGlobalId.BackColor = System.Drawing.Color.White;
            this.lblGlobalId.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblGlobalId.Location = new System.Drawing.Point(20, 123);
            this.lblGlobalId.Name = "lblGlobalId";
            this.lblGlobalId.Size = new System.Drawing.Size(90, 16);
            this.lblGlobalId.TabIndex = 2;
            this.lblGlobalId.Text = "Global ID:";
            this.lblGlobalId.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblPrice
            // 
            this.lblPrice.BackColor = System.Drawing.Color.White;
            this.lblPrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblPrice.Location = new System.Drawing.Point(20, 148);
            this.lblPrice.Name = "lblPrice";
            this.lblPrice.Size = new System.Drawing.Size(90, 16);
            this.lblPrice.TabIndex = 3;
            this.lblPrice.Text = "Price:";
            this.lblPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblFileSize
            // 
            this.lblFileSize.BackColor = System.Drawing.Color.White;
            this.lblFileSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblFileSize.Location = new System.Drawing.Point(20, 173);
            this.lblFileSize.Name = "lblFileSize";
            this.lblFileSize.Size = new System.Drawing.Size(90, 16);
            this.lblFileSize.TabIndex = 4;
            this.lblFileSize.Text = "File Size:";
            this.lblFileSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPurchaseOrder
            // 
            this.txtPurchaseOrder.Location = new System.Drawing.Point(116, 199);
            this.txtPurchaseOrder.MaxLength = 39;
            this.txtPurchaseOrder.Name = "txtPurchaseOrder";
            this.txtPurchaseOrder.Size = new System.Drawing.Size(140, 20);
            this.txtPurchaseOrder.TabIndex = 5;
            // 
            // lblPurchaseOrder
            // 
            this.lblPurchaseOrder.BackColor = System.Drawing.Color.White;
            this.lblPurchaseOrder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblPurchaseOrder.Location = new System.Drawing.Point(20, 200);
            this.lblPurchaseOrder.Name = "lblPurchaseOrder";
            this.lblPurchaseOrder.Size = new System.Drawing.Size(90, 16);
            this.lblPurchaseOrder.TabIndex = 6;
            this.lblPurchaseOrder.Text = "Purchase Order:";
            this.lblPurchaseOrder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnConfirm
            // 
            this.btnConfirm.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnConfirm.Location = new System.Drawing.Point(126, 288);
            this.btnConfirm.Name = "btnConfirm";
            this.btnConfirm.Size = new System.Drawing.Size(112, 23);
            this.btnConfirm.TabIndex = 8;
            this.btnConfirm.Text = "Purchase";
            this.btnConfirm.Click += new System.EventHandler(this.btnConfirm_Click);
            // 
            // btnDecline
            // 
            this.btnDecline.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnDecline.Location = new System.Drawing.Point(244, 288);
            this.btnDecline.Name = "btnDecline";
            this.btnDecline.Size = new System.Drawing.Size(112, 23);
            this.btnDecline.TabIndex = 9;
            this.btnDecline.Text = "Cancel";
            this.btnDecline.Click += new System.EventHandler(this.btnDecline_Click);
            // 
            // lblUserMessage
            // 
            this.lblUserMessage.BackColor = System.Drawing.Color.White;
            this.lblUserMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblUserMessage.Location = new System.Drawing.Point(20, 66);
            this.lblUserMessage.Name = "lblUserMessage";
            this.lblUserMessage.Size = new System.Drawing.Size(336, 16);
            this.lblUserMessage.TabIndex = 10;
            this.lblUserMessage.Text = "You are about to purchase the following video: ";
            // 
            // lnkTermsOfSale
            // 
            this.lnkTermsOfSale.BackColor = System.Drawing.Color.White;
            this.lnkTermsOfSale.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lnkTermsOfSale.LinkArea = new System.Windows.Forms.LinkArea(49, 13);
            this.lnkTermsOfSale.Location = new System.Drawing.Point(20, 231);
            this.lnkTermsOfSale.Name = "lnkTermsOfSale";
            this.lnkTermsOfSale.Size = new System.Drawing.Size(336, 30);
            this.lnkTermsOfSale.TabIndex = 11;
            this.lnkTermsOfSale.TabStop = true;
            this.lnkTermsOfSale.Text = "By purchasing this video you are agreeing to our Terms of Sale.";
            this.lnkTermsOfSale.UseCompatibleTextRendering = true;
            this.lnkTermsOfSale.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkTermsOfSale_LinkClicked);
            // 
            // lblGlobalIdValue
            // 
            this.lblGlobalIdValue.BackColor = System.Drawing.Color.White;
            this.lblGlobalIdValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblGlobalIdValue.Location = new System.Drawing.Point(116, 123);
            this.lblGlobalIdValue.Name = "lblGlobalIdValue";
            this.lblGlobalIdValue.Size = new System.Drawing.Size(240, 16);
            this.lblGlobalIdValue.TabIndex = 13;
            this.lblGlobalIdValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblPriceValue
            // 
            this.lblPriceValue.BackColor = System.Drawing.Color.White;
            this.lblPriceValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblPriceValue.Location = new System.Drawing.Point(116, 148);
            this.lblPriceValue.Name = "lblPriceValue";
            this.lblPriceValue.Size = new System.Drawing.Size(240, 16);
            this.lblPriceValue.TabIndex = 14;
            this.lblPriceValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblFileSizeValue
            // 
            this.lblFileSizeValue.BackColor = System.Drawing.Color.White;
            this.lblFileSizeValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblFileSizeValue.Location = new System.Drawing.Point(116, 173);
            this.lblFileSizeValue.Name = "lblFileSizeValue";
            this.lblFileSizeValue.Size = new System.Drawing.Size(240, 16);
            this.lblFileSizeValue.TabIndex = 15;
            this.lblFileSizeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // picLogo
            // 
            this.picLogo.Image = ((System.Drawing.Image)(resources.GetObject("picLogo.Image")));
            this.picLogo.Location = new System.Drawing.Point(0, 0);
            this.picLogo.Name = "picLogo";
            this.picLogo.Size = new System.Drawing.Size(273, 64);
            this.picLogo.TabIndex = 16;
            this.picLogo.TabStop = false;
            // 
            // lblHorizontalRule
            // 
            this.lblHorizontalRule.BackColor = System.Drawing.Color.DimGray;
            this.lblHorizontalRule.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblHorizontalRule.Location = new System.Drawing.Point(13, 272);
            this.lblHorizontalRule.Name = "lblHorizontalRule";
            this.lblHorizontalRule.Size = new System.Drawing.Size(350, 1);
            this.lblHorizontalRule.TabIndex = 17;
            // 
            // lblSeriesTitle
            // 
            this.lblSeriesTitle.BackColor = System.Drawing.Color.White;
            this.lblSeriesTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblSeriesTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSeriesTitle.Location = new System.Drawing.Point(20, 86);
            this.lblSeriesTitle.Name = "lblSeriesTitle";
            this.lblSeriesTitle.Size = new System.Drawing.Size(336, 30);
            this.lblSeriesTitle.TabIndex = 19;
            this.lblSeriesTitle.Text = "Sample Video Title Identity";
            this.lblSeriesTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblOptional
            // 
            this.lblOptional.AutoSize = true;
            this.lblOptional.ForeColor = System.Drawing.Color.DimGray;
            this.lblOptional.Location = new System.Drawing.Point(262, 202);
            this.lblOptional.Name = "lblOptional";
            this.lblOptional.Size = new System.Drawing.Size(52, 13);
            this.lblOptional.TabIndex = 20;
            this.lblOptional.Text = "(Optional)";
            // 
            // lnkQuestionMark
            // 
            this.lnkQuestionMark.AutoSize = true;
            this.lnkQuestionMark.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline;
            this.lnkQuestionMark.Location = new System.Drawing.Point(320, 203);
            this.lnkQuestionMark.Name = "lnkQuestionMark";
            this.lnkQuestionMark.Size = new System.Drawing.Size(13, 13);
            this.lnkQuestionMark.TabIndex = 22;
            this.lnkQuestionMark.TabStop = true;
            this.lnkQuestionMark.Text = "?";
            this.tipPurchaseConfirmation.SetToolTip(this.lnkQuestionMark, "Text entered in this field will be displayed on your schools monthly invoice. \r\nCustomise your invoice with school purchase order numbers or appropriate text, \r\nor alternatively leave it blank.");
            // 
            // tipPurchaseConfirmation
            // 
            this.tipPurchaseConfirmation.AutoPopDelay = 15000;
            this.tipPurchaseConfirmation.InitialDelay = 100;
            this.tipPurchaseConfirmation.IsBalloon = true;
            this.tipPurchaseConfirmation.ReshowDelay = 100;
            this.tipPurchaseConfirmation.ShowAlways = true;
            // 
            // frmPurchaseConfirmation
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(375, 325);
            this.Controls.Add(this.lnkQuestionMark);
            this.Controls.Add(this.lblOptional);
            this.Controls.Add(this.lblSeriesTitle);
            this.Controls.Add(this.lblHorizontalRule);
            this.Controls.Add(this.lblFileSizeValue);
            this.Controls.Add(this.lblPriceValue);
            this.Controls.Add(this.lblGlobalIdValue);
            this.Controls.Add(this.lnkTermsOfSale);
            this.Controls.Add(this.lblUserMessage);
            this.Controls.Add(this.btnDecline);
            this.Controls.Add(this.btnConfirm);
            this.Controls.Add(this.lblPurchaseOrder);
            this.Controls.Add(this.txtPurchaseOrder);
            this.Controls.Add(this.lblFileSize);
            this.Controls.Add(this.lblPrice);
            this.Controls.Add(this.lblGlobalId);
            this.Controls.Add(this.picLogo);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "frmPurchaseConfirmation";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Purchase Confirmation";
            this.Load += new System.EventHandler(this.frmPurchaseConfirmation_Load);
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
