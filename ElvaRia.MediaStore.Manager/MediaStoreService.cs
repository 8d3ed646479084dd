using System.Web.Services;
using System.Web.Services.Description;
using System.Web.Services.Protocols;
using ElvaRia.Components.Configuration;
using ElvaRia.MediaStore.Manager.StoreService;

namespace ElvaRia.MediaStore.Manager
{
    /// <summary>
    /// SOAP client of the Media Store web service, at the address the Media Store settings give.
    /// </summary>
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [WebServiceBindingAttribute(Name = "MediaStoreServiceSoap", Namespace = Ns)]
    public class MediaStoreService : SoapHttpClientProtocol
    {
        private const string Ns = "http://storeservices.elvaria.com.au";

        public MediaStoreService()
        {
            this.Url = CConfig.MediaStore.ServiceUrl;
            this.Timeout = Properties.Settings.Default.WebServiceTimeout;
        }

        [SoapDocumentMethod(Ns + "/ValidateUser", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public User ValidateUser(string username, string password)
        {
            return (User)this.Invoke("ValidateUser", new object[] { username, password })[0];
        }

        [SoapDocumentMethod(Ns + "/GetAssetPurchaseDetails", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public AssetPurchaseDetails GetAssetPurchaseDetails(string assetGuid, string customerGuid)
        {
            return (AssetPurchaseDetails)this.Invoke("GetAssetPurchaseDetails", new object[] { assetGuid, customerGuid })[0];
        }

        [SoapDocumentMethod(Ns + "/GetPackageDetail", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public Package GetPackageDetail(string accessKey, string packageGuid)
        {
            return (Package)this.Invoke("GetPackageDetail", new object[] { accessKey, packageGuid })[0];
        }

        [SoapDocumentMethod(Ns + "/GetAssetsByPackage", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public Asset[] GetAssetsByPackage(string accessKey, string packageGuid)
        {
            return (Asset[])this.Invoke("GetAssetsByPackage", new object[] { accessKey, packageGuid })[0];
        }

        [SoapDocumentMethod(Ns + "/GetPurchaseNotDownloadedAssets", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public Asset[] GetPurchaseNotDownloadedAssets(string accessKey, int customerCrmId)
        {
            return (Asset[])this.Invoke("GetPurchaseNotDownloadedAssets", new object[] { accessKey, customerCrmId })[0];
        }

        [SoapDocumentMethod(Ns + "/CommitSuccessfulDownload", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void CommitSuccessfulDownload(string transactionGuid, string userGuid, string assetGuid, string priceGuid)
        {
            this.Invoke("CommitSuccessfulDownload", new object[] { transactionGuid, userGuid, assetGuid, priceGuid });
        }

        [SoapDocumentMethod(Ns + "/GetDetailedAsset", RequestNamespace = Ns, ResponseNamespace = Ns, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public DetailedAsset GetDetailedAsset(string assetGuid)
        {
            return (DetailedAsset)this.Invoke("GetDetailedAsset", new object[] { assetGuid })[0];
        }
    }
}
