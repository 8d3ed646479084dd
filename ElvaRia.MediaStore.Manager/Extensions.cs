/*
 * Carries data for two kinds of event: the outcome and details of a purchase confirmation, and the
 * progress of one download item. Each constructor calls a private Initialise that sets strings to
 * empty and numbers and flags to zero or false, so readers need not test those properties for
 * null.
 */
using System;

namespace ElvaRia.MediaStore.Manager {
    public class PurchaseConfirmationEventArgs {
        public Boolean Confirmed { get; set; }
        public Boolean ServiceFailed { get; set; }
        public String  AssetGuid { get; set; }
        public String TransactionGuid { get; set; }
        public String PriceGuid { get; set; }
        public String PurchaseOrder { get; set; }
        public String UserGuid { get; set; }
        public Int32 FileSize { get; set; }
        public String Series { get; set; }
        public String Title { get; set; }
        /// <summary>
        /// ServiceException and SourceFormHandle are public fields that Initialise does not set, so
        /// they stay null and IntPtr.Zero until assigned.
        /// </summary>
        public Exception ServiceException;
        public IntPtr SourceFormHandle;

        public PurchaseConfirmationEventArgs() {
            Initialise();
        }

        private void Initialise() {
            this.Confirmed = false;
            this.ServiceFailed = false;
            this.AssetGuid = string.Empty;
            this.TransactionGuid = string.Empty;
            this.PriceGuid = string.Empty;
            this.PurchaseOrder = string.Empty;
            this.UserGuid = string.Empty;
            this.FileSize = 0;
            this.Series = string.Empty;
            this.Title = string.Empty;
        }
    }

    public class DownloadItemProgressChangedEventArgs {
        public String Id { get; set; }
        public String FilenamePath { get; set; }
        public Double Progress { get; set; }
        public Double ContentLength { get; set; }
        public DownloadItemState State { get; set; }

        public DownloadItemProgressChangedEventArgs(String id, Double progress) {
            // Initialise runs first because it resets Id and Progress; calling it after these
            // assignments would wipe them. State is never set here and keeps its enum default.
            Initialise();
            this.Id = id;
            this.Progress = progress;
        }

        private void Initialise() {
            this.Id = string.Empty;
            this.FilenamePath = string.Empty;
            this.Progress = 0.0;
            this.ContentLength = 0.0;
        }
    }
}
