namespace ElvaRia.MediaStore.Manager
{
    partial class frmSignIn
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSignIn));
            this.picLogo = new System.Windows.Forms.PictureBox();
            this.lblUserMessage = new System.Windows.Forms.Label();
            this.lblPassword = new System.Windows.Forms.Label();
            this.lblUsername = new System.Windows.Forms.Label();
            this.txtPassword = new System.Windows.Forms.TextBox();
            this.txtUsername = new System.Windows.Forms.TextBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSignIn = new System.Windows.Forms.Button();
            this.lblManagerVersion = new System.Windows.Forms.Label();
            this.lblHorizontalRule = new System.Windows.Forms.Label();
            this.lblBulletPoint3 = new System.Windows.Forms.Label();
            this.lnkLostPassword = new System.Windows.Forms.LinkLabel();
            this.lblBulletPoint1 = new System.Windows.Forms.Label();
            this.lblBulletPoint2 = new System.Windows.Forms.Label();
            this.lnkBrowseStore = new System.Windows.Forms.LinkLabel();
            this.lnkGetAccount = new System.Windows.Forms.LinkLabel();
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // picLogo
            // 
            this.picLogo.Image = ((System.Drawing.Image)(resources.GetObject("picLogo.Image")));
            this.picLogo.Location = new System.Drawing.Point(0, 0);
            this.picLogo.Name = "picLogo";
            this.picLogo.Size = new System.Drawing.Size(384, 72);
            this.picLogo.TabIndex = 11;
            this.picLogo.TabStop = false;
            // 
            // lblUserMessage
            // 
            this.lblUserMessage.Location = new System.Drawing.Point(46, 68);
            this.lblUserMessage.Name = "lblUserMessage";
            this.lblUserMessage.Size = new System.Drawing.Size(336, 23);
            this.lblUserMessage.TabIndex = 6;
            this.lblUserMessage.Text = "If you have an existing account, sign in to start purchasing.";
            // 
            // lblPassword
            // 
            this.lblPassword.Location = new System.Drawing.Point(46, 122);
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.Size = new System.Drawing.Size(65, 23);
            this.lblPassword.TabIndex = 2;
            this.lblPassword.Text = "Password:";
            this.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblUsername
            // 
            this.lblUsername.Location = new System.Drawing.Point(46, 95);
            this.lblUsername.Name = "lblUsername";
            this.lblUsername.Size = new System.Drawing.Size(65, 23);
            this.lblUsername.TabIndex = 0;
            this.lblUsername.Text = "Username:";
            this.lblUsername.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPassword
            // 
            this.txtPassword.Location = new System.Drawing.Point(117, 124);
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.PasswordChar = '*';
            this.txtPassword.Size = new System.Drawing.Size(248, 20);
            this.txtPassword.TabIndex = 3;
            // 
            // txtUsername
            // 
            this.txtUsername.Location = new System.Drawing.Point(117, 98);
            this.txtUsername.Name = "txtUsername";
            this.txtUsername.Size = new System.Drawing.Size(248, 20);
            this.txtUsername.TabIndex = 1;
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.White;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(269, 150);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(96, 23);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnSignIn
            // 
            this.btnSignIn.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSignIn.Location = new System.Drawing.Point(167, 150);
            this.btnSignIn.Name = "btnSignIn";
            this.btnSignIn.Size = new System.Drawing.Size(96, 23);
            this.btnSignIn.TabIndex = 5;
            this.btnSignIn.Text = "Sign in";
            this.btnSignIn.Click += new System.EventHandler(this.btnSignIn_Click);
            // 
            // lblManagerVersion
            // 
            this.lblManagerVersion.ForeColor = System.Drawing.SystemColors.AppWorkspace;
            this.lblManagerVersion.Location = new System.Drawing.Point(198, 186);
            this.lblManagerVersion.Name = "lblManagerVersion";
            this.lblManagerVersion.Size = new System.Drawing.Size(200, 13);
            this.lblManagerVersion.TabIndex = 12;
            this.lblManagerVersion.Text = "[Version Number]";
            this.lblManagerVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblHorizontalRule
            // 
            this.lblHorizontalRule.BackColor = System.Drawing.Color.DimGray;
            this.lblHorizontalRule.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblHorizontalRule.Location = new System.Drawing.Point(10, 200);
            this.lblHorizontalRule.Name = "lblHorizontalRule";
            this.lblHorizontalRule.Size = new System.Drawing.Size(390, 1);
            this.lblHorizontalRule.TabIndex = 9;
            // 
            // lblBulletPoint3
            // 
            this.lblBulletPoint3.AutoSize = true;
            this.lblBulletPoint3.Font = new System.Drawing.Font("Microsoft Sans Serif", 16F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBulletPoint3.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(249)))), ((int)(((byte)(159)))), ((int)(((byte)(46)))));
            this.lblBulletPoint3.Location = new System.Drawing.Point(5, 245);
            this.lblBulletPoint3.Name = "lblBulletPoint3";
            this.lblBulletPoint3.Size = new System.Drawing.Size(20, 26);
            this.lblBulletPoint3.TabIndex = 27;
            this.lblBulletPoint3.Text = "▪";
            // 
            // lnkLostPassword
            // 
            this.lnkLostPassword.AutoSize = true;
            this.lnkLostPassword.Location = new System.Drawing.Point(22, 251);
            this.lnkLostPassword.Name = "lnkLostPassword";
            this.lnkLostPassword.Size = new System.Drawing.Size(104, 13);
            this.lnkLostPassword.TabIndex = 15;
            this.lnkLostPassword.TabStop = true;
            this.lnkLostPassword.Text = "Lost your password?";
            this.lnkLostPassword.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkLostPassword_LinkClicked);
            // 
            // lblBulletPoint1
            // 
            this.lblBulletPoint1.AutoSize = true;
            this.lblBulletPoint1.Font = new System.Drawing.Font("Microsoft Sans Serif", 16F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBulletPoint1.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(249)))), ((int)(((byte)(159)))), ((int)(((byte)(46)))));
            this.lblBulletPoint1.Location = new System.Drawing.Point(5, 205);
            this.lblBulletPoint1.Name = "lblBulletPoint1";
            this.lblBulletPoint1.Size = new System.Drawing.Size(20, 26);
            this.lblBulletPoint1.TabIndex = 25;
            this.lblBulletPoint1.Text = "▪";
            // 
            // lblBulletPoint2
            // 
            this.lblBulletPoint2.AutoSize = true;
            this.lblBulletPoint2.Font = new System.Drawing.Font("Microsoft Sans Serif", 16F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBulletPoint2.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(249)))), ((int)(((byte)(159)))), ((int)(((byte)(46)))));
            this.lblBulletPoint2.Location = new System.Drawing.Point(5, 225);
            this.lblBulletPoint2.Name = "lblBulletPoint2";
            this.lblBulletPoint2.Size = new System.Drawing.Size(20, 26);
            this.lblBulletPoint2.TabIndex = 24;
            this.lblBulletPoint2.Text = "▪";
            // 
            // lnkBrowseStore
            // 
            this.lnkBrowseStore.AutoSize = true;
            this.lnkBrowseStore.Location = new System.Drawing.Point(22, 231);
            this.lnkBrowseStore.Name = "lnkBrowseStore";
            this.lnkBrowseStore.Size = new System.Drawing.Size(182, 13);
            this.lnkBrowseStore.TabIndex = 14;
            this.lnkBrowseStore.TabStop = true;
            this.lnkBrowseStore.Text = "I just want to browse the Media Store";
            this.lnkBrowseStore.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkBrowseStore_LinkClicked);
            // 
            // lnkGetAccount
            // 
            this.lnkGetAccount.AutoSize = true;
            this.lnkGetAccount.Location = new System.Drawing.Point(22, 211);
            this.lnkGetAccount.Name = "lnkGetAccount";
            this.lnkGetAccount.Size = new System.Drawing.Size(278, 13);
            this.lnkGetAccount.TabIndex = 13;
            this.lnkGetAccount.TabStop = true;
            this.lnkGetAccount.Text = "Create a Media Store account to start purchasing content";
            this.lnkGetAccount.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkGetAccount_LinkClicked);
            // 
            // frmSignIn
            // 
            this.AcceptButton = this.btnSignIn;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(409, 277);
            this.ControlBox = false;
            this.Controls.Add(this.lblBulletPoint3);
            this.Controls.Add(this.lnkLostPassword);
            this.Controls.Add(this.lblBulletPoint1);
            this.Controls.Add(this.lblBulletPoint2);
            this.Controls.Add(this.lnkBrowseStore);
            this.Controls.Add(this.lnkGetAccount);
            this.Controls.Add(this.lblManagerVersion);
            this.Controls.Add(this.lblHorizontalRule);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSignIn);
            this.Controls.Add(this.lblUserMessage);
            this.Controls.Add(this.lblPassword);
            this.Controls.Add(this.lblUsername);
            this.Controls.Add(this.txtPassword);
            this.Controls.Add(this.txtUsername);
            this.Controls.Add(this.picLogo);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmSignIn";
            this.Text = "ElvaRia Media Store Sign in";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmSignIn_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
