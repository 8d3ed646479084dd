/*
 * Holds what a purchase view shows for one package: its id, name, video count, total file size and
 * a service failure flag, with the strings starting empty rather than null.
 */
using System;

namespace ElvaRia.MediaStore.Manager.ViewModels
{
    public class PackagePurchaseViewModel
    {
        public string PackageGuid {get;set;}
        public string PackageName { get; set; }
        public int VideoCount { get; set; }
        public int TotalFileSize { get; set; }
        public bool ServiceFailed {get;set;}

        public PackagePurchaseViewModel(){
            this.PackageGuid = String.Empty;
            this.PackageName = String.Empty;
            this.VideoCount = 0;
            this.TotalFileSize = 0;
            this.ServiceFailed = false;
        }
    }
}
