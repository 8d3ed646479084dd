/*
 * Shows a confirmation dialog for downloading one library. The constructor fetches the library's
 * details from the store service into Model and fills the value labels. Yes and No each build
 * PackagePurchaseConfirmationEventArgs and raise PackagePurchaseConfirmedOrDeclined. The args
 * carry the decision, the library GUID, the user GUID, the URL-encoded purchase order and the
 * form's handle. A failed fetch is logged, flagged on Model.ServiceFailed and passed through the
 * same event with its exception attached. The Load handler removes the borders the designer gives
 * the labels. The terms link opens a web page, or shows a message box if that fails.
 */
using System.Windows.Forms;
using ElvaRia.MediaStore.Components;
using ElvaRia.MediaStore.Manager.Enums;
using ElvaRia.MediaStore.Manager.StoreService;
using Microsoft.VisualBasic;

namespace ElvaRia.MediaStore.Manager
{
    /// <summary>
    /// Confirmation dialog for one library. It reports Yes, No or a failed fetch only through
    /// PackagePurchaseConfirmedOrDeclined, and never closes itself, so closing is left to the
    /// event's handler.
    /// </summary>
    public class frmPackagePurchase : Form
    {

        #region Private Members

        /// <summary>
        /// Created in Initialise and used only by LoadLibraryDetails, so it is null before the
        /// constructor reaches that point.
        /// </summary>
        private MediaStoreService store;
        /// <summary>
        /// Backing delegate for PackagePurchaseConfirmedOrDeclined. It is null while nobody is
        /// subscribed.
        /// </summary>
        private PackagePurchaseConfirmationHandler PackagePurchaseConfirmationHandlerEvent;

        #endregion

        #region Public Members

        /// <summary>
        /// Initialised inline, so it exists before InitializeComponent and Initialise run. It is
        /// public so the creator can read ServiceFailed once the constructor returns.
        /// </summary>
        public ViewModels.PackagePurchaseViewModel Model = new ViewModels.PackagePurchaseViewModel();

        #endregion

        #region Class Constructor & Initialiser

        public frmPackagePurchase(string libraryGuid)
        {
          // Controls must exist before Initialise, because DisplayLibraryDetails writes straight
          // into the labels.
          InitializeComponent();
          Initialise(libraryGuid);
        }

        /// <summary>
        /// Load the library details from the store service then display them.
        /// </summary>
        private void Initialise(string libraryGuid)
        {
            // Stored first because LoadLibraryDetails reads the GUID from Model to build its
            // request.
            Model.PackageGuid = libraryGuid;
            store = new MediaStoreService();

            // This runs inside the constructor, before any caller can hold a reference to
            // subscribe with. So when it raises a failure, no handler is attached yet, and
            // Model.ServiceFailed is the signal the creator can see.
            LoadLibraryDetails();

            // Data might have no value due to webs service failed.
            if (Model.ServiceFailed)
            {
                // On failure the labels keep their designer text and the value labels stay blank.
                // Callers should check Model.ServiceFailed after construction.
                return;
            }

            DisplayLibraryDetails();


        }


        #endregion

        #region Service & Data Methods

        /// <summary>
        /// Returns true after copying four values from the service reply into Model. On any
        /// exception it logs, sets the flag, raises a failed decision carrying the exception, and
        /// returns false.
        /// </summary>
        private bool LoadLibraryDetails()
        {
            try
            {
                // Any exception from this call, or from reading a property of its reply, is
                // handled by the catch below.
                var library = store.GetPackageDetail(ManagerConfigurationData.StoreServiceAccessKey, Model.PackageGuid);
                // The GUID is replaced with the one the service returns, so later events carry the
                // service's value.
                Model.PackageGuid = library.PackageGuid;
                Model.PackageName = library.Name;
                Model.TotalFileSize = library.TotalFileSize;
                Model.VideoCount = library.AssetCount;
            }
            catch (System.Exception exp)
            {
                MsUtilLog.RecordMessage(exp,
                    "Failed on fetch library data from web service.",
                    "{32CDD191-97DC-4EF0-AF2E-387329FBA7CC}");

                // Set before the event is raised, so a handler that reads Model already sees the
                // failure.
                Model.ServiceFailed = true;

                // Send event failed action.
                var args = new PackagePurchaseConfirmationEventArgs();
                args.ServiceFailed = true;
                args.ServiceException = exp;
                // Only ServiceFailed and ServiceException are set on these args; Confirmed,
                // PackageGuid and the rest keep the values the args type starts with.
                OnPurchaseDecision(args);

                return false;
            }

            return true;
        }


        #endregion

        #region UI Events & Methods

        /// <summary>
        /// Show confirmation form data from Media Store web service response.
        /// </summary>
        private void DisplayLibraryDetails()
        {
            // Runs only after a successful fetch. The size is TotalFileSize divided by 1,048,576,
            // so 3,670,016 gives 3.5, shown as "3.50 GB".
            lblLibraryName.Text = Model.PackageName;
            lblVideoCountValue.Text = Model.VideoCount.ToString();
            // Price is always shown as "Free", whatever the service returned.
            lblPriceValue.Text = "Free";

            // Calculate video size for display in GB.
            var videoFileSize = System.Convert.ToDouble(Model.TotalFileSize) / (1024 * 1024);
            // Two decimals, formatted with the current culture's decimal separator.
            lblTotalFileSizeValue.Text = string.Format("{0:0.00} GB", videoFileSize);
        }

        /// <summary>
        /// Only using setting border style.  When the form is loading, 
        /// the command was defeated by Designer command.
        /// </summary>
        private void RemoveElementsBorder()
        {
            // Covers exactly the ten controls the designer gives a FixedSingle border. A control
            // added later with a border needs a line here, or it keeps that border at run time.
            lblUserMessage.BorderStyle = BorderStyle.None;
            lblLibraryName.BorderStyle = BorderStyle.None;
            lblVideoCount.BorderStyle = BorderStyle.None;
            lblVideoCountValue.BorderStyle = BorderStyle.None;
            lblTotalFileSize.BorderStyle = BorderStyle.None;
            lblTotalFileSizeValue.BorderStyle = BorderStyle.None;
            lblPrice.BorderStyle = BorderStyle.None;
            lblPriceValue.BorderStyle = BorderStyle.None;
            lblPurchaseOrder.BorderStyle = BorderStyle.None;
            lnkTermsOfSale.BorderStyle = BorderStyle.None;
        }

        /// <summary>
        /// Reached only from the terms link; a failure to open the page is logged and shown to the
        /// user, never rethrown.
        /// </summary>
        private void PerformTermsOfSales()
        {
            // Get term of condition web page URL section
            // then localise for http and https address.
            var pageUrl = MediaStoreUtilities.LocaliseWebAddress(MediaStorePage.TermsConditionsPageUrl);

            try
            {
                // Passing a URL to Process.Start lets the shell open it in the default browser.
                System.Diagnostics.Process.Start(pageUrl);
            }
            catch (System.Exception exp)
            {
                // Uses its own fixed identifier, different from the fetch failure's, so the two
                // log entries can be told apart.
                MsUtilLog.RecordMessage(exp, 
                    "Failed to open web page through Internet browser.",
                    "{67720628-B340-40B0-9E7F-8F0878962AE3}");

                // Set exception event.
                var message =
                    string.Format("Cannot open page with Internet browser: {0}{1}", pageUrl, System.Environment.NewLine);

                // The message box uses the form's title as its caption.
                MessageBox.Show(message, Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

        }

        /// <summary>
        /// Shared by Yes and No. Each click builds fresh args, and the form stays open, so a second
        /// click raises the event again. For example, a purchase order typed as "PO 7/B" arrives as
        /// "PO+7%2fB".
        /// </summary>
        private void MakeDecision(bool confirmed)
        {
            // Include the decision whether to proceed or not (confirmed property).
            var args = new PackagePurchaseConfirmationEventArgs();
            // ServiceFailed is not set here, which lets handlers tell a user's choice from the
            // failure raised by LoadLibraryDetails.
            args.Confirmed = confirmed;
            // This is the GUID the service returned, or the constructor's argument if the service
            // call itself threw.
            args.PackageGuid = Model.PackageGuid;
            args.UserGuid = ManagerPersistentData.UserGuid;
            // The text is URL-encoded, so spaces become "+" and other characters become %XX. The
            // encoded value can be longer than the 39 characters the text box allows.
            args.PurchaseOrder = System.Web.HttpUtility.UrlEncode(txtPurchaseOrder.Text);
            // Reading Handle creates the window handle if it does not exist yet.
            args.SourceFormHandle = Handle;
            OnPurchaseDecision(args);
        }

        /// <summary>
        /// Single raise point for both user decisions and fetch failures.
        /// </summary>
        private void OnPurchaseDecision(PackagePurchaseConfirmationEventArgs e)
        {
            // With no subscribers the decision is dropped without notice.
            if (PackagePurchaseConfirmationHandlerEvent != null)
            {
                // Handlers run synchronously on the calling thread in subscription order. An
                // exception from one stops the remaining handlers and propagates back to the click
                // or the constructor.
                PackagePurchaseConfirmationHandlerEvent(this, e);
            }
        }


        #endregion

        #region Events
        /// <summary>
        /// Subscribing the same handler twice makes it run twice per decision, because
        /// Delegate.Combine appends without checking for duplicates.
        /// </summary>
        public event PackagePurchaseConfirmationHandler PackagePurchaseConfirmedOrDeclined
        {
            add
            {
                // Lock-free add, as a field-like event does it. Read the delegate, combine, and
                // swap only if the field is unchanged. If another thread changed it in between,
                // retry with the newer value.
                PackagePurchaseConfirmationHandler current = PackagePurchaseConfirmationHandlerEvent;
                PackagePurchaseConfirmationHandler expected;
                do
                {
                    expected = current;
                    // While no one is subscribed, expected is null and Combine returns value
                    // itself.
                    var combined = (PackagePurchaseConfirmationHandler)System.Delegate.Combine(expected, value);
                    // The loop test casts to object to compare references. Delegate == compares
                    // invocation lists, so an equal but different delegate could end the loop
                    // although this exchange stored nothing.
                    current = System.Threading.Interlocked.CompareExchange<PackagePurchaseConfirmationHandler>(
                        ref PackagePurchaseConfirmationHandlerEvent, combined, expected);
                } while ((object)current != (object)expected);
            }
            remove
            {
                // Same compare-and-swap retry loop as add, using Delegate.Remove. Removing a
                // handler that is not subscribed leaves the list as it was.
                PackagePurchaseConfirmationHandler current = PackagePurchaseConfirmationHandlerEvent;
                PackagePurchaseConfirmationHandler expected;
                do
                {
                    expected = current;
                    // Delegate.Remove drops the last matching entry and returns null once no
                    // handlers remain, which restores the null that OnPurchaseDecision checks for.
                    var remaining = (PackagePurchaseConfirmationHandler)System.Delegate.Remove(expected, value);
                    current = System.Threading.Interlocked.CompareExchange<PackagePurchaseConfirmationHandler>(
                        ref PackagePurchaseConfirmationHandlerEvent, remaining, expected);
                } while ((object)current != (object)expected);
            }
        }

        /// <summary>
        /// Load runs after InitializeComponent, so the designer's FixedSingle borders are shown
        /// only at design time.
        /// </summary>
        private void frmPackagePurchase_Load(object sender, System.EventArgs e)
        {
            // Set border style after designer changes.
            RemoveElementsBorder();
        }

        /// <summary>
        /// The designer's LinkArea(49, 13) covers only the words "Terms of Sale", so only a click
        /// on them raises this.
        /// </summary>
        private void lnkTermsOfSale_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            PerformTermsOfSales();
        }

        /// <summary>
        /// Neither button has a DialogResult set in the designer, so a click does not end
        /// ShowDialog by itself.
        /// </summary>
        private void btnDecline_Click(object sender, System.EventArgs e)
        {
            MakeDecision(false);
        }
        private void btnConfirm_Click(object sender, System.EventArgs e)
        {
            MakeDecision(true);
        }
        #endregion

        #region UI Widgets
        private System.Windows.Forms.PictureBox picLogo;
        /// <summary>
        /// Its balloon tip text is registered on tipPurchaseConfirmation in InitializeComponent.
        /// </summary>
        private System.Windows.Forms.LinkLabel lnkQuestionMark;
        private System.Windows.Forms.Label lblOptional;
        private System.Windows.Forms.Label lblLibraryName;
        private System.Windows.Forms.Label lblHorizontalRule;
        private System.Windows.Forms.Label lblPriceValue;
        private System.Windows.Forms.Label lblTotalFileSizeValue;
        private System.Windows.Forms.Label lblVideoCountValue;
        private System.Windows.Forms.LinkLabel lnkTermsOfSale;
        private System.Windows.Forms.Label lblUserMessage;
        private System.Windows.Forms.Button btnDecline;
        private System.Windows.Forms.Button btnConfirm;
        private System.Windows.Forms.Label lblPurchaseOrder;
        /// <summary>
        /// MaxLength 39 limits the typed text; the encoding applied in MakeDecision comes after
        /// that limit.
        /// </summary>
        private System.Windows.Forms.TextBox txtPurchaseOrder;
        private System.Windows.Forms.Label lblPrice;
        private System.Windows.Forms.Label lblTotalFileSize;
        private System.Windows.Forms.Label lblVideoCount;
        /// <summary>
        /// Built inside the components container, so the Dispose method releases it along with that
        /// container.
        /// </summary>
        private System.Windows.Forms.ToolTip tipPurchaseConfirmation;
        #endregion

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // The tooltip is the only component that InitializeComponent places in this container.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // Base disposal releases the controls held in Controls, including every label and
            // button declared above.
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof (frmPackagePurchase));
            this.picLogo = new System.Windows.Forms.PictureBox();
            this.lnkQuestionMark = new System.Windows.Forms.LinkLabel();
            this.lblOptional = new System.Windows.Forms.Label();
            this.lblLibraryName = new System.Windows.Forms.Label();
            this.lblHorizontalRule = new System.Windows.Forms.Label();
            this.lblPriceValue = new System.Windows.Forms.Label();
            this.lblTotalFileSizeValue = new System.Windows.Forms.Label();
            this.lblVideoCountValue = new System.Windows.Forms.Label();
            this.lnkTermsOfSale = new System.Windows.Forms.LinkLabel();
            this.lblUserMessage = new System.Windows.Forms.Label();
            this.btnDecline = new System.Windows.Forms.Button();
            this.btnConfirm = new System.Windows.Forms.Button();
            this.lblPurchaseOrder = new System.Windows.Forms.Label();
            this.txtPurchaseOrder = new System.Windows.Forms.TextBox();
            this.lblPrice = new System.Windows.Forms.Label();
            this.lblTotalFileSize = new System.Windows.Forms.Label();
            this.lblVideoCount = new System.Windows.Forms.Label();
            this.tipPurchaseConfirmation = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // picLogo
            // 
            this.picLogo.Image = ((System.Drawing.Image)(resources.GetObject("picLogo.Image")));
            this.picLogo.Location = new System.Drawing.Point(0, 0);
            this.picLogo.Name = "picLogo";
            this.picLogo.Size = new System.Drawing.Size(273, 64);
            this.picLogo.TabIndex = 17;
            this.picLogo.TabStop = false;
            // 
            // lnkQuestionMark
            // 
            this.lnkQuestionMark.AutoSize = true;
            this.lnkQuestionMark.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline;
            this.lnkQuestionMark.Location = new System.Drawing.Point(322, 204);
            this.lnkQuestionMark.Name = "lnkQuestionMark";
            this.lnkQuestionMark.Size = new System.Drawing.Size(13, 13);
            this.lnkQuestionMark.TabIndex = 38;
            this.lnkQuestionMark.TabStop = true;
            this.lnkQuestionMark.Text = "?";
            this.tipPurchaseConfirmation.SetToolTip(this.lnkQuestionMark, "Text entered in this field will be displayed on your schools monthly invoice. ");
            // 
            // lblOptional
            // 
            this.lblOptional.AutoSize = true;
            this.lblOptional.ForeColor = System.Drawing.Color.DimGray;
            this.lblOptional.Location = new System.Drawing.Point(264, 203);
            this.lblOptional.Name = "lblOptional";
            this.lblOptional.Size = new System.Drawing.Size(52, 13);
            this.lblOptional.TabIndex = 37;
            this.lblOptional.Text = "(Optional)";
            // 
            // lblLibraryName
            // 
            this.lblLibraryName.BackColor = System.Drawing.Color.White;
            this.lblLibraryName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblLibraryName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLibraryName.Location = new System.Drawing.Point(12, 87);
            this.lblLibraryName.Name = "lblLibraryName";
            this.lblLibraryName.Size = new System.Drawing.Size(336, 30);
            this.lblLibraryName.TabIndex = 36;
            this.lblLibraryName.Text = "Sample Video Library Name";
            this.lblLibraryName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblHorizontalRule
            // 
            this.lblHorizontalRule.BackColor = System.Drawing.Color.DimGray;
            this.lblHorizontalRule.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblHorizontalRule.Location = new System.Drawing.Point(5, 273);
            this.lblHorizontalRule.Name = "lblHorizontalRule";
            this.lblHorizontalRule.Size = new System.Drawing.Size(350, 1);
            this.lblHorizontalRule.TabIndex = 35;
            // 
            // lblPriceValue
            // 
            this.lblPriceValue.BackColor = System.Drawing.Color.White;
            this.lblPriceValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblPriceValue.Location = new System.Drawing.Point(118, 174);
            this.lblPriceValue.Name = "lblPriceValue";
            this.lblPriceValue.Size = new System.Drawing.Size(230, 16);
            this.lblPriceValue.TabIndex = 34;
            this.lblPriceValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblTotalFileSizeValue
            // 
            this.lblTotalFileSizeValue.BackColor = System.Drawing.Color.White;
            this.lblTotalFileSizeValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblTotalFileSizeValue.Location = new System.Drawing.Point(118, 149);
            this.lblTotalFileSizeValue.Name = "lblTotalFileSizeValue";
            this.lblTotalFileSizeValue.Size = new System.Drawing.Size(230, 16);
            this.lblTotalFileSizeValue.TabIndex = 33;
            this.lblTotalFileSizeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblVideoCountValue
            // 
            this.lblVideoCountValue.BackColor = System.Drawing.Color.White;
            this.lblVideoCountValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblVideoCountValue.Location = new System.Drawing.Point(118, 124);
            this.lblVideoCountValue.Name = "lblVideoCountValue";
            this.lblVideoCountValue.Size = new System.Drawing.Size(230, 16);
            this.lblVideoCountValue.TabIndex = 32;
            this.lblVideoCountValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lnkTermsOfSale
            // 
            this.lnkTermsOfSale.BackColor = System.Drawing.Color.White;
            this.lnkTermsOfSale.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lnkTermsOfSale.LinkArea = new System.Windows.Forms.LinkArea(49, 13);
            this.lnkTermsOfSale.Location = new System.Drawing.Point(12, 232);
            this.lnkTermsOfSale.Name = "lnkTermsOfSale";
            this.lnkTermsOfSale.Size = new System.Drawing.Size(336, 30);
            this.lnkTermsOfSale.TabIndex = 31;
            this.lnkTermsOfSale.TabStop = true;
            this.lnkTermsOfSale.Text = "By purchasing this video you are agreeing to our Terms of Sale.";
            this.lnkTermsOfSale.UseCompatibleTextRendering = true;
            this.lnkTermsOfSale.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkTermsOfSale_LinkClicked);
            // 
            // lblUserMessage
            // 
            this.lblUserMessage.BackColor = System.Drawing.Color.White;
            this.lblUserMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblUserMessage.Location = new System.Drawing.Point(12, 67);
            this.lblUserMessage.Name = "lblUserMessage";
            this.lblUserMessage.Size = new System.Drawing.Size(336, 16);
            this.lblUserMessage.TabIndex = 30;
            this.lblUserMessage.Text = "You are about to download the following video library: ";
            // 
            // btnDecline
            // 
            this.btnDecline.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnDecline.Location = new System.Drawing.Point(236, 289);
            this.btnDecline.Name = "btnDecline";
            this.btnDecline.Size = new System.Drawing.Size(112, 23);
            this.btnDecline.TabIndex = 29;
            this.btnDecline.Text = "&No";
            this.btnDecline.Click += new System.EventHandler(this.btnDecline_Click);
            // 
            // btnConfirm
            // 
            this.btnConfirm.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnConfirm.Location = new System.Drawing.Point(118, 289);
            this.btnConfirm.Name = "btnConfirm";
            this.btnConfirm.Size = new System.Drawing.Size(112, 23);
            this.btnConfirm.TabIndex = 28;
            this.btnConfirm.Text = "&Yes";
            this.btnConfirm.Click += new System.EventHandler(this.btnConfirm_Click);
            // 
            // lblPurchaseOrder
            // 
            this.lblPurchaseOrder.BackColor = System.Drawing.Color.White;
            this.lblPurchaseOrder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblPurchaseOrder.Location = new System.Drawing.Point(12, 201);
            this.lblPurchaseOrder.Name = "lblPurchaseOrder";
            this.lblPurchaseOrder.Size = new System.Drawing.Size(100, 16);
            this.lblPurchaseOrder.TabIndex = 27;
            this.lblPurchaseOrder.Text = "Purchase Order:";
            this.lblPurchaseOrder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPurchaseOrder
            // 
            this.txtPurchaseOrder.Location = new System.Drawing.Point(118, 200);
            this.txtPurchaseOrder.MaxLength = 39;
            this.txtPurchaseOrder.Name = "txtPurchaseOrder";
            this.txtPurchaseOrder.Size = new System.Drawing.Size(140, 20);
            this.txtPurchaseOrder.TabIndex = 26;
            // 
            // lblPrice
            // 
            this.lblPrice.BackColor = System.Drawing.Color.White;
            this.lblPrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblPrice.Location = new System.Drawing.Point(12, 174);
            this.lblPrice.Name = "lblPrice";
            this.lblPrice.Size = new System.Drawing.Size(100, 16);
            this.lblPrice.TabIndex = 25;
            this.lblPrice.Text = "Price:";
            this.lblPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblTotalFileSize
            // 
            this.lblTotalFileSize.BackColor = System.Drawing.Color.White;
            this.lblTotalFileSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblTotalFileSize.Location = new System.Drawing.Point(12, 149);
            this.lblTotalFileSize.Name = "lblTotalFileSize";
            this.lblTotalFileSize.Size = new System.Drawing.Size(100, 16);
            this.lblTotalFileSize.TabIndex = 24;
            this.lblTotalFileSize.Text = "Total File Size:";
            this.lblTotalFileSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblVideoCount
            // 
            this.lblVideoCount.BackColor = System.Drawing.Color.White;
            this.lblVideoCount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblVideoCount.Location = new System.Drawing.Point(12, 124);
            this.lblVideoCount.Name = "lblVideoCount";
            this.lblVideoCount.Size = new System.Drawing.Size(100, 16);
            this.lblVideoCount.TabIndex = 23;
            this.lblVideoCount.Text = "Number of Videos:";
            this.lblVideoCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tipPurchaseConfirmation
            // 
            this.tipPurchaseConfirmation.AutoPopDelay = 15000;
            this.tipPurchaseConfirmation.InitialDelay = 100;
            this.tipPurchaseConfirmation.IsBalloon = true;
            this.tipPurchaseConfirmation.ReshowDelay = 100;
            this.tipPurchaseConfirmation.ShowAlways = true;
            // 
            // frmPackagePurchase
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(365, 326);
            this.Controls.Add(this.lnkQuestionMark);
            this.Controls.Add(this.lblOptional);
            this.Controls.Add(this.lblLibraryName);
            this.Controls.Add(this.lblHorizontalRule);
            this.Controls.Add(this.lblPriceValue);
            this.Controls.Add(this.lblTotalFileSizeValue);
            this.Controls.Add(this.lblVideoCountValue);
            this.Controls.Add(this.lnkTermsOfSale);
            this.Controls.Add(this.lblUserMessage);
            this.Controls.Add(this.btnDecline);
            this.Controls.Add(this.btnConfirm);
            this.Controls.Add(this.lblPurchaseOrder);
            this.Controls.Add(this.txtPurchaseOrder);
            this.Controls.Add(this.lblPrice);
            this.Controls.Add(this.lblTotalFileSize);
            this.Controls.Add(this.lblVideoCount);
            this.Controls.Add(this.picLogo);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "frmPackagePurchase";
            this.Text = "Library Download Confirmation";
            this.Load += new System.EventHandler(this.frmPackagePurchase_Load);
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        #endregion
    }
}
