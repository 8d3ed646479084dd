/*
 * Drives the Media Store sign-in dialog. It fills in the username remembered in configuration. On
 * sign-in it runs a proxy test, then calls the store web service to check the credentials and
 * records the outcome in Model. A failure at any step becomes a message in Model.Response, which
 * PerformSignIn shows in a warning box, while success closes the form. Closing the form writes the
 * username back to configuration unless the stored marker value has switched that off. Each of the
 * three links opens a localised store page in the default browser, or shows a message with the
 * address if the browser cannot be started.
 */
using System;
using ElvaRia.MediaStore.Manager.Enums;
using ElvaRia.MediaStore.Manager.StoreService;
using FenviNor;

namespace ElvaRia.MediaStore.Manager
{
    public partial class frmSignIn : System.Windows.Forms.Form
    {
        /// <summary>
        /// Stored in place of a username to mean the username should not be remembered; Initialise
        /// compares the stored value against it exactly.
        /// </summary>
        public const string USERNAME_STORAGE_DISABLE_TAG = "-1";
        /// <summary>
        /// Set only in Initialise; while true, SaveUsername leaves the stored marker alone, so the
        /// opt-out carries over to later runs.
        /// </summary>
        public bool IsUsernameStorageDisable = false;

        #region Model
        /// <summary>
        /// Carries the sign-in outcome: SignIn fills User, Response and SuccessfullyLoggedIn, and
        /// PerformSignIn reads Response to report failures.
        /// </summary>
        public ViewModels.SignInViewModel Model = new ViewModels.SignInViewModel();
        #endregion

#region Windows Form Designer generated code

        private System.Windows.Forms.PictureBox picLogo;
        private System.Windows.Forms.Label lblUserMessage;
        private System.Windows.Forms.Label lblPassword;
        private System.Windows.Forms.Label lblUsername;
        private System.Windows.Forms.TextBox txtPassword;
        private System.Windows.Forms.TextBox txtUsername;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSignIn;
        private System.Windows.Forms.Label lblManagerVersion;
        private System.Windows.Forms.Label lblHorizontalRule;
        private System.Windows.Forms.Label lblBulletPoint3;
        private System.Windows.Forms.LinkLabel lnkLostPassword;
        private System.Windows.Forms.Label lblBulletPoint1;
        private System.Windows.Forms.Label lblBulletPoint2;
        private System.Windows.Forms.LinkLabel lnkBrowseStore;
        private System.Windows.Forms.LinkLabel lnkGetAccount;

        public frmSignIn()
        {
            //This call is required by the Windows Form Designer.
            InitializeComponent();

            // Runs after InitializeComponent because it writes to lblManagerVersion and
            // txtUsername, which exist only once the designer code has created them.
            Initialise();
        }

        /// <summary>
        /// Initialise contents of the sign-in screen
        /// </summary>
        private void Initialise()
        {
            lblManagerVersion.Text = MediaStoreUtilities.ManagerVersionLabel;

            // For example, a stored value of "-1" sets the flag and leaves the box empty, while a
            // stored value such as user01 is copied into txtUsername.
            if (ElvaRia.Components.Configuration.CConfig.MediaStore.LastUsername == USERNAME_STORAGE_DISABLE_TAG)
            {
                IsUsernameStorageDisable = true;
            }

            // A null or empty stored value leaves the username box at its designer default.
            if (!IsUsernameStorageDisable && !string.IsNullOrEmpty(ElvaRia.Components.Configuration.CConfig.MediaStore.LastUsername))
            {
                txtUsername.Text = ElvaRia.Components.Configuration.CConfig.MediaStore.LastUsername;
            }
        }

        private void frmSignIn_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            // Also runs for the Close call after a successful sign-in, so the username that was
            // just accepted is stored.
            SaveUsername();
        }

        private void btnSignIn_Click(object sender, System.EventArgs e)
        {
            PerformSignIn();
        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            // Ends the whole application rather than only this dialog.
            System.Windows.Forms.Application.Exit();
        }

        private void lnkGetAccount_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            PerformGetAccount();
        }

        private void lnkBrowseStore_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            PerformBrowseStore();
        }

        private void lnkLostPassword_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            PerformLostPassword();
        }

        /// <summary>
        /// Takes the entered username and password from the controls and compares them to valid users.
        /// </summary>
        private void PerformSignIn()
        {
            // Update display (disable controls during sign in)
            btnSignIn.Enabled = false;
            // Input is disabled before the blocking network calls so the user cannot resubmit or
            // edit while the service is contacted; Update repaints the form so the disabled state
            // shows before the UI thread blocks.
            txtUsername.Enabled = false;
            txtPassword.Enabled = false;
            this.Update();

            // Proxy settings should be tested before signing in
            bool proxyTest = MediaStoreUtilities.InternetProxyTest(this);

            // If the proxy test fails, no sign-in is attempted and execution falls through to
            // re-enabling the controls.
            if (proxyTest == true)
            {
                // signin to the Media Store
                bool signedInSuccessfully = SignIn(txtUsername.Text, txtPassword.Text);

                if (signedInSuccessfully == false)
                {
                    // Sign-in failed
                    System.Windows.Forms.MessageBox.Show(Model.Response, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                    // Only the password is cleared, so the user can retry with the same username.
                    txtPassword.Text = string.Empty;
                }
                else
                {
                    // Sign-in successful
                    this.Close();
                }
            }

            // reset Display
            btnSignIn.Enabled = true;
            // Reached on every path, including a failed proxy test or a failed sign-in, so the
            // form is ready for another attempt.
            txtUsername.Enabled = true;
            txtPassword.Enabled = true;
        }

        /// <summary>
        /// Saves username for on-the-spot storage
        /// </summary>
        private void SaveUsername()
        {
            if (!IsUsernameStorageDisable)
            {
                // Stores whatever the box holds, even an empty string, which Initialise then
                // ignores on the next start.
                ElvaRia.Components.Configuration.CConfig.MediaStore.LastUsername = txtUsername.Text;
            }
        }

        /// <summary>
        /// Opens the sign-up page: LocaliseWebAddress turns the page identifier into an address,
        /// and Process.Start hands it to the system's default handler.
        /// </summary>
        private void PerformGetAccount()
        {
            // Create web-address
            string lWebAddress = MediaStoreUtilities.LocaliseWebAddress(MediaStorePage.SignUpPageUrl);

            try
            {
                System.Diagnostics.Process.Start(lWebAddress);
            }
            catch (System.Exception oEx)
            {
                // A failure to start the browser is logged and then shown as a message containing
                // the address, so the user can open it by hand.
                MsUtilLog.RecordMessage(oEx, "Failed to launch Internet browser.", "{0A73871B-6344-4233-8C03-7EB1B0E68310}");

                string lMessage = "Your Internet browser could not be opened. Please" + System.Environment.NewLine;
                lMessage += "visit " + lWebAddress + " to obtain" + System.Environment.NewLine;
                lMessage += "a Media Store account.";
                System.Windows.Forms.MessageBox.Show(lMessage, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Follows the same pattern as PerformGetAccount, for the default landing page.
        /// </summary>
        private void PerformBrowseStore()
        {
            // Create web-address
            string lWebAddress = MediaStoreUtilities.LocaliseWebAddress(MediaStorePage.DefaultLandingPageUrl);

            try
            {
                System.Diagnostics.Process.Start(lWebAddress);
            }
            catch (System.Exception oEx)
            {
                MsUtilLog.RecordMessage(oEx, "Failed to launch Internet browser.", "{5E70D740-E748-4001-AAD7-11F1060055FD}");

                string lMessage = "Your internet browser could not be opened. Please" + System.Environment.NewLine;
                lMessage += "visit " + lWebAddress + " to browse the" + System.Environment.NewLine;
                lMessage += "Media Store.";
                System.Windows.Forms.MessageBox.Show(lMessage, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Follows the same pattern as PerformGetAccount, for the lost-password page.
        /// </summary>
        private void PerformLostPassword()
        {
            // Create web-address
            string lWebAddress = MediaStoreUtilities.LocaliseWebAddress(MediaStorePage.LostPasswordPageUrl);

            try
            {
                System.Diagnostics.Process.Start(lWebAddress);
            }
            catch (System.Exception oEx)
            {
                MsUtilLog.RecordMessage(oEx, "Failed to launch Internet browser.", "{0D02C576-B671-4942-903F-02EC96AC951E}");

                string lMessage = "Your internet browser could not be opened. Please" + System.Environment.NewLine;
                lMessage += "visit " + lWebAddress + " to browse the" + System.Environment.NewLine;
                lMessage += "Media Store.";
                System.Windows.Forms.MessageBox.Show(lMessage, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
            }
        }

        // Connects to the Data Store and logs in the user, returns true on success
        private bool SignIn(string username, string password)
        {
            // A new service proxy is created for each attempt; its Url and Proxy must be set
            // before ValidateUser makes the network call.
            MediaStoreService MediaStore = new MediaStoreService();

            // Retrieve the URL to use from the configuration file
            try
            {
                // Each of the three steps has its own handler, so Model.Response names the step
                // that failed, while the exception itself goes only to the log.
                MediaStore.Url = ElvaRia.Components.Configuration.CConfig.MediaStore.ServiceUrl;
            }
            catch (System.Exception oEx)
            {
                Model.Response = "An error occured when resolving Media Store Service URL.";
                MsUtilLog.RecordMessage(oEx, "Failed to obtain MediaStore.ServiceUrl", "{9CD6A2F6-7D46-47eb-9250-0A4A029E4EB6}");
                return false;
            }

            // Setup proxy settings for web-request
            try
            {
                // A failure here stops sign-in before any credentials are sent.
                MediaStore.Proxy = (new CvNetEx()).GetCurrentProxy();
            }
            catch (System.Exception oEx)
            {
                Model.Response = "An error occured while identifying user's proxy settings.";
                MsUtilLog.RecordMessage(oEx, "Failed to obtain user's proxy settings", "{076104BA-18D6-45d5-8AB4-89323ACF13F5}");
                return false;
            }

            // Validate user
            try
            {
                // Any exception from the service call, such as a network error or timeout, is
                // reported as a validation error rather than as wrong credentials.
                Model.User = MediaStore.ValidateUser(username, password);
            }
            catch (System.Exception oEx)
            {
                Model.Response = "An error occured while validating user's authentication.";
                MsUtilLog.RecordMessage(oEx, "Failed to validate user's authentication", "{FE60B54F-7B2E-4a47-8DAA-116AACFBE364}");
                return false;
            }

            // Check user mode (role)
            if (Model.User.Mode == UserRole.Expired)
            {
                // An expired account gets the same wording as wrong credentials, so the message
                // does not tell the two apart.
                Model.Response = "The username and password that you have entered is incorrect." + System.Environment.NewLine;
                Model.Response += "Please check your details and try again.";
                return false;
            }

            if (Model.User.Mode == UserRole.DeletedAccount)
            {
                // A deleted account gets its own message telling the user the account must be
                // reactivated.
                Model.Response = "Your account is no longer available." + System.Environment.NewLine;
                Model.Response += "Please contact ElvaRia to reactivate your account: accounts@mediavendor.example";
                return false;
            }

            // Any other role counts as success; only Expired and DeletedAccount are rejected here.
            Model.SuccessfullyLoggedIn = true;

            return true;
        }
#endregion
    }
}
