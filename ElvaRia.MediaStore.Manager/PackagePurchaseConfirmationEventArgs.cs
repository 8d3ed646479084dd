/*
 * Carries the result of a package purchase confirmation: the identifiers involved, whether it was
 * confirmed, and any service failure with its exception. The constructor sets all six string
 * properties to empty and both flags to false, while ServiceException stays null and
 * SourceFormHandle stays zero until assigned.
 */
using System;
using System.Windows.Forms;

namespace ElvaRia.MediaStore.Manager
{
    public class PackagePurchaseConfirmationEventArgs
    {
        public string PackageGuid {get;set;}
        public bool Confirmed {get;set;}
        public bool ServiceFailed {get;set;}
        public string TransactionGuid {get;set;}
        public string PriceGuid {get;set;}
        public string PurchaseOrder {get;set;}
        public string UserGuid {get;set;}
        public string FileSize {get;set;}
        public Exception ServiceException;
        public IntPtr SourceFormHandle;

        public PackagePurchaseConfirmationEventArgs(){
            this.PackageGuid = String.Empty;
            this.Confirmed = false;
            this.ServiceFailed = false;
            this.TransactionGuid = String.Empty;
            this.PriceGuid = String.Empty;
            this.PurchaseOrder = String.Empty;
            this.UserGuid = String.Empty;
            this.FileSize = String.Empty;
        }
    }
}
