/*
 * Holds state for three views: the manager window with its browser and resizable download panel, a
 * purchase, and a sign-in. Constructors give the string and service-object properties non-null
 * starting values, so views can read them before any service call has filled them;
 * ManagerViewModel leaves DownloadManager null until it is assigned.
 */
using System;
using ElvaRia.Components.Net;

namespace ElvaRia.MediaStore.Manager.ViewModels {
    public class ManagerViewModel {
        // Web Browser
        public ElvaRiaWebBrowser Browser { get; private set; }
        public DownloadManager DownloadManager { get; set; }
        public Boolean IsDownloadManagerCollapsed { get; set; }
        public Boolean IsHandleDragging { get; set; }
        public Int32 PreviousDragY { get; set; }
        public Int32 DownloadManagerThresholdHeight { get; set; }
        public Int32 PanelSpacing { get; set; }
        public Boolean NavigationError { get; set; }
        public String ErrorMessage { get; set; }
        
        public ManagerViewModel() {
            this.Browser = new ElvaRiaWebBrowser();
            this.IsDownloadManagerCollapsed = false;
            this.IsHandleDragging = false;
            // Starts at -1 rather than zero, with IsHandleDragging false, before any drag position
            // has been stored.
            this.PreviousDragY = -1;
            this.DownloadManagerThresholdHeight = 112;
            this.PanelSpacing = 2;
            this.NavigationError = false;
            this.ErrorMessage = string.Empty;
        }
    }

    public class PurchaseViewModel {
        public String AssetGuid { get; set; }
        public String TransactionGuid { get; set; }
        public Boolean ServiceFailed { get; set; }
        public ElvaRia.MediaStore.Manager.StoreService.AssetPurchaseDetails AssetPurchaseDetails { get; set; }

        public PurchaseViewModel() {
            AssetGuid = string.Empty;
            TransactionGuid = string.Empty;
            ServiceFailed = false;
            AssetPurchaseDetails = new Manager.StoreService.AssetPurchaseDetails();
        }
    }

    public class SignInViewModel {
        public String Response { get; set; }
        public ElvaRia.MediaStore.Manager.StoreService.User User { get; set; }
        public Boolean SuccessfullyLoggedIn { get; set; }

        public SignInViewModel() {
            Response = string.Empty;
            User = new Manager.StoreService.User();
            // Mode is set to Invalid so a fresh User carries no usable role, matching
            // SuccessfullyLoggedIn being false.
            User.Mode = Manager.StoreService.UserRole.Invalid;
            SuccessfullyLoggedIn = false;
        }
    }

}
