/*
 * Shows a purchase dialog for one asset and reports the user's choice to whoever handles
 * PurchaseConfirmedOrDeclined. The constructor stores the asset guid on Model and then calls
 * Initialise, which asks MediaStoreService for the asset's purchase details and fills the labels
 * from them. If the service call throws, the error is logged, Model.ServiceFailed is set,
 * OnPurchaseDecision is called with failure args, and the labels are left as they are. Both
 * buttons go through MakeDecision, which copies Model values and the purchase order text into the
 * event args.
 */
using System;
using System.Web;
using System.Diagnostics;
using System.Windows.Forms;
using ElvaRia.MediaStore.Manager.ViewModels;
using ElvaRia.MediaStore.Manager.Enums;

using ElvaRia.Components.Configuration;

namespace ElvaRia.MediaStore.Manager
{
	public partial class frmPurchaseConfirmation : System.Windows.Forms.Form 
	{
		#region Child Form Properities and Methods
        
        /// <summary>
        /// Shared state for the form: the asset guid, the fetched purchase details, the failure
        /// flag and the transaction guid that MakeDecision reads.
        /// </summary>
        public PurchaseViewModel Model = new PurchaseViewModel();
        public frmPurchaseConfirmation(string assetGuid) 
		{
			InitializeComponent();

            // This must be set before Initialise, because FetchAssetProperty passes it to the
            // service.
            Model.AssetGuid = assetGuid;

			Initialise();
		}

		/// <summary>
		/// Raised through OnPurchaseDecision for Purchase/Download, for Cancel, and when the detail
		/// fetch fails.
		/// </summary>
		public event PurchaseConfirmationHandler PurchaseConfirmedOrDeclined;
        private MediaStoreService store;

		#endregion

        #region Initialintion Methods
        
        private void Initialise() 
		{
			store = new MediaStoreService();

			FetchAssetProperty();

            // AssetPurchaseDetails was not assigned from the service when it failed, so the
            // display step is skipped.
            if (this.Model.ServiceFailed)
				return;

			DisplayAssetProperty();
		}

		#endregion

		#region Web Service and Display methods
		
		private void FetchAssetProperty() 
		{
			try 
			{
                this.Model.AssetPurchaseDetails = store.GetAssetPurchaseDetails(this.Model.AssetGuid, ManagerPersistentData.CustomerGuid);
			} 
			catch (Exception e) 
			{
				MsUtilLog.RecordMessage(e, "Failed on fetch asset data from web service.", "{ED72EDEE-FD15-4C22-B5FE-AB2E23410877}");
                this.Model.ServiceFailed = true;

				PurchaseConfirmationEventArgs ea = new PurchaseConfirmationEventArgs();
				ea.ServiceFailed		= true;
				ea.ServiceException		= e;

				// A failure uses the same event as a user choice: only ServiceFailed and
				// ServiceException are set, and Confirmed keeps its default.
				OnPurchaseDecision(ea);
			}
		}

		private void DisplayAssetProperty() 
		{
            // IsTermUpdate is checked before HasBeenDownloaded, so it wins when both are true. The
            // final else keeps the designer's user message text.
            if (this.Model.AssetPurchaseDetails.IsTermUpdate)
            {
                this.lblUserMessage.Text = "You are about to download the following video:";
                this.Text = "Purchase Confirmation";
                this.lnkTermsOfSale.Text = "By downloading this video you are agreeing to our Terms of Sale.";
                // The link span is worked out from the new text rather than kept from the
                // designer. For example, "By downloading this video you are agreeing to our Terms
                // of Sale." gives start 50 and length 13, whereas the designer's purchasing text
                // starts at 49.
                this.lnkTermsOfSale.LinkArea = new System.Windows.Forms.LinkArea(this.lnkTermsOfSale.Text.IndexOf("Terms of Sale"), "Terms of Sale".Length);
            }
            else if (this.Model.AssetPurchaseDetails.HasBeenDownloaded)
            {
                this.lblUserMessage.Text = "This video has already been purchased by your institution:";
                this.Text = "Purchase Confirmation";
                this.lnkTermsOfSale.Text = "This video can be downloaded again for free." + Environment.NewLine + "By downloading this video you are agreeing to our Terms of Sale.";
                this.lnkTermsOfSale.LinkArea = new System.Windows.Forms.LinkArea(this.lnkTermsOfSale.Text.IndexOf("Terms of Sale"), "Terms of Sale".Length);
            }
            else
            {
                this.Text = "Purchase Confirmation";
                this.lnkTermsOfSale.Text = "By purchasing this video you are agreeing to our Terms of Sale.";
                this.lnkTermsOfSale.LinkArea = new System.Windows.Forms.LinkArea(this.lnkTermsOfSale.Text.IndexOf("Terms of Sale"), "Terms of Sale".Length);
            }

            // Otherwise the button keeps the designer's "Purchase" caption. A zero price shows
            // "Download" even when the asset was never downloaded.
            if (this.Model.AssetPurchaseDetails.HasBeenDownloaded || this.Model.AssetPurchaseDetails.PriceValue == 0)
            {
                this.btnConfirm.Text = "Download";
            }

            this.lblSeriesTitle.Text = this.Model.AssetPurchaseDetails.SeriesTitle;
			this.lblGlobalIdValue.Text		= this.Model.AssetPurchaseDetails.CvcVideoIdLabel;
            this.lblPriceValue.Text			= this.Model.AssetPurchaseDetails.PriceLabel;
            this.lblFileSizeValue.Text		= this.Model.AssetPurchaseDetails.FileSizeLabel;
        }

		#endregion

		#region UI Related Methods
		/// <summary>
		/// The designer draws borders on these controls. Load removes them, so they never show at
		/// run time.
		/// </summary>
		private void RemoveElementsBorder() 
		{
			lblUserMessage.BorderStyle		= BorderStyle.None;
			lblSeriesTitle.BorderStyle		= BorderStyle.None;
			lblGlobalId.BorderStyle			= BorderStyle.None;
			lblGlobalIdValue.BorderStyle	= BorderStyle.None;
            lblPrice.BorderStyle			= BorderStyle.None;
            lblPriceValue.BorderStyle		= BorderStyle.None;
			lblFileSize.BorderStyle			= BorderStyle.None;
			lblFileSizeValue.BorderStyle	= BorderStyle.None;
			lblPurchaseOrder.BorderStyle	= BorderStyle.None;
			lnkTermsOfSale.BorderStyle		= BorderStyle.None;
		}

		private void PerformTermsOfSales() 
		{
            // The same URL appears in the fallback message if the browser cannot be started.
            string url = MediaStoreUtilities.LocaliseWebAddress(MediaStorePage.TermsConditionsPageUrl);

			try 
			{
				Process.Start(url);
			} 
			catch(Exception e) 
			{
				MsUtilLog.RecordMessage(e, "Failed to open web page through Internet browser.", "{A0A4D2CB-B283-4F2B-A9C4-90BFC17BA22B}");

				string message	 = "Your Internet browser could not be opened. Please" + Environment.NewLine;
					   message	+= "visit " + url + " to obtain" + Environment.NewLine;
					   message	+= "a Media Store account.";
                
				MessageBox.Show(message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}
		#endregion

		#region Event Handlers
        
        private void frmPurchaseConfirmation_Load(object sender, EventArgs e) 
		{
			RemoveElementsBorder();
		}

		private void lnkTermsOfSale_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e) 
		{
			PerformTermsOfSales();
		}
        
		private void btnConfirm_Click(object sender, EventArgs e) 
		{
			MakeDecision(true);
		}

		private void btnDecline_Click(object sender, EventArgs e) 
		{
			MakeDecision(false);
		}

		private void MakeDecision(bool confirmed) 
		{
            PurchaseConfirmationEventArgs ea = new PurchaseConfirmationEventArgs();
			ea.Confirmed				= confirmed;
            ea.AssetGuid				= this.Model.AssetGuid;
            ea.PriceGuid				= this.Model.AssetPurchaseDetails.PriceGuid;
            ea.TransactionGuid			= this.Model.TransactionGuid;
			ea.UserGuid					= ManagerPersistentData.UserGuid;
            ea.FileSize					= this.Model.AssetPurchaseDetails.FileSize;
            ea.Series					= this.Model.AssetPurchaseDetails.Series;
            ea.Title					= this.Model.AssetPurchaseDetails.Title;
			// The field is optional, so this may be an empty string. The text box limits typed
			// input to 39 characters before encoding.
			ea.PurchaseOrder			= HttpUtility.UrlEncode(txtPurchaseOrder.Text);
			// The window handle of this dialog, passed so that handlers receive it.
			ea.SourceFormHandle			= this.Handle;

			OnPurchaseDecision(ea);
        }

		private void OnPurchaseDecision(PurchaseConfirmationEventArgs e) 
		{
			// With no subscribers, every decision and failure report is silently dropped.
			if (PurchaseConfirmedOrDeclined != null)
				PurchaseConfirmedOrDeclined(this, e);
        }
		#endregion
	}
}
