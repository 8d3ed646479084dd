using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace ElvaRia.ErrorDialogs
{
    /// <summary>How grave the error the dialog reports is: it picks the dialog's icon.</summary>
    public enum ErrorDialogFormTypes
    {
        Ok = 0,
        Snag = 1,
        Critical = 2
    }

    /// <summary>
    /// Reports an error: its title, message and number, with a link to the knowledge base page of
    /// the error (the address followed by the customer's number, ErrorConfigs.CustomerId).
    /// </summary>
    public class ErrorDialogForm : Form
    {
        private readonly PictureBox iconBox = new PictureBox { Location = new Point(12, 12), Size = new Size(32, 32) };
        private readonly Label titleLabel = new Label { Location = new Point(56, 12), Size = new Size(360, 22), Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold) };
        private readonly TextBox messageTextBox = new TextBox { Location = new Point(56, 38), Size = new Size(360, 96), Multiline = true, ReadOnly = true, TabStop = false, BorderStyle = BorderStyle.None, ScrollBars = ScrollBars.Vertical };
        private readonly LinkLabel knowledgeBaseLinkLabel = new LinkLabel { Location = new Point(56, 142), Size = new Size(260, 20) };
        private readonly Button okButton = new Button { Location = new Point(336, 140), Size = new Size(80, 26), Text = "OK", DialogResult = DialogResult.OK };

        public ErrorDialogForm(string code, string title, string message, ErrorDialogFormTypes type, string knowledgeBaseUrl, string applicationTitle)
        {
            Code = code;
            KnowledgeBaseUrl = knowledgeBaseUrl;
            Text = applicationTitle;
            ClientSize = new Size(430, 178);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            AcceptButton = okButton;
            messageTextBox.BackColor = BackColor;

            titleLabel.Text = title;
            messageTextBox.Text = message;
            iconBox.Image = (type == ErrorDialogFormTypes.Critical ? SystemIcons.Error : type == ErrorDialogFormTypes.Snag ? SystemIcons.Warning : SystemIcons.Information).ToBitmap();
            knowledgeBaseLinkLabel.Text = string.Format("Error {0}: more information", code);
            knowledgeBaseLinkLabel.Visible = !string.IsNullOrEmpty(knowledgeBaseUrl);
            knowledgeBaseLinkLabel.LinkClicked += KnowledgeBaseLinkLabel_LinkClicked;

            Controls.AddRange(new Control[] { iconBox, titleLabel, messageTextBox, knowledgeBaseLinkLabel, okButton });
        }

        public string Code { get; private set; }

        public string KnowledgeBaseUrl { get; private set; }

        /// <summary>The page of this error for this customer.</summary>
        public string KnowledgeBasePage
        {
            get { return KnowledgeBaseUrl + ErrorConfigs.CustomerId; }
        }

        private void KnowledgeBaseLinkLabel_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            try
            {
                Process.Start(KnowledgeBasePage);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
            }
        }
    }
}
