#pragma warning disable 1591

namespace ElvaRia.MediaStore.Manager.StoreService {
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class Package {
        
        private string packageGuidField;
        
        private string nameField;
        
        private string codeField;
        
        private string coverImageField;
        
        private int assetCountField;
        
        private int totalFileSizeField;
        
        /// <remarks/>
        public string PackageGuid {
            get {
                return this.packageGuidField;
            }
            set {
                this.packageGuidField = value;
            }
        }
        
        /// <remarks/>
        public string Name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        /// <remarks/>
        public string Code {
            get {
                return this.codeField;
            }
            set {
                this.codeField = value;
            }
        }
        
        /// <remarks/>
        public string CoverImage {
            get {
                return this.coverImageField;
            }
            set {
                this.coverImageField = value;
            }
        }
        
        /// <remarks/>
        public int AssetCount {
            get {
                return this.assetCountField;
            }
            set {
                this.assetCountField = value;
            }
        }
        
        /// <remarks/>
        public int TotalFileSize {
            get {
                return this.totalFileSizeField;
            }
            set {
                this.totalFileSizeField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class AccountResult {
        
        private bool successfulField;
        
        private string messageField;
        
        private string userGuidField;
        
        private string usernameField;
        
        private string emailField;
        
        private string passwordField;
        
        /// <remarks/>
        public bool Successful {
            get {
                return this.successfulField;
            }
            set {
                this.successfulField = value;
            }
        }
        
        /// <remarks/>
        public string Message {
            get {
                return this.messageField;
            }
            set {
                this.messageField = value;
            }
        }
        
        /// <remarks/>
        public string UserGuid {
            get {
                return this.userGuidField;
            }
            set {
                this.userGuidField = value;
            }
        }
        
        /// <remarks/>
        public string Username {
            get {
                return this.usernameField;
            }
            set {
                this.usernameField = value;
            }
        }
        
        /// <remarks/>
        public string Email {
            get {
                return this.emailField;
            }
            set {
                this.emailField = value;
            }
        }
        
        /// <remarks/>
        public string Password {
            get {
                return this.passwordField;
            }
            set {
                this.passwordField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class BasicServiceCustomer {
        
        private int customerCrmIdField;
        
        private string customerNameField;
        
        private int cvcCountryIdField;
        
        /// <remarks/>
        public int CustomerCrmId {
            get {
                return this.customerCrmIdField;
            }
            set {
                this.customerCrmIdField = value;
            }
        }
        
        /// <remarks/>
        public string CustomerName {
            get {
                return this.customerNameField;
            }
            set {
                this.customerNameField = value;
            }
        }
        
        /// <remarks/>
        public int CvcCountryId {
            get {
                return this.cvcCountryIdField;
            }
            set {
                this.cvcCountryIdField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class GetCustomerInformationResponseModel {
        
        private string customerGuidField;
        
        private int cvcCustomerIdField;
        
        private string customerNameField;
        
        private string countryCodeField;
        
        private string institutionField;
        
        /// <remarks/>
        public string CustomerGuid {
            get {
                return this.customerGuidField;
            }
            set {
                this.customerGuidField = value;
            }
        }
        
        /// <remarks/>
        public int CvcCustomerId {
            get {
                return this.cvcCustomerIdField;
            }
            set {
                this.cvcCustomerIdField = value;
            }
        }
        
        /// <remarks/>
        public string CustomerName {
            get {
                return this.customerNameField;
            }
            set {
                this.customerNameField = value;
            }
        }
        
        /// <remarks/>
        public string CountryCode {
            get {
                return this.countryCodeField;
            }
            set {
                this.countryCodeField = value;
            }
        }
        
        /// <remarks/>
        public string Institution {
            get {
                return this.institutionField;
            }
            set {
                this.institutionField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class ElvaRiaMediaStoreError {
        
        private string instanceGuidField;
        
        private System.DateTime dateField;
        
        private int codeField;
        
        private string messageField;
        
        /// <remarks/>
        public string InstanceGuid {
            get {
                return this.instanceGuidField;
            }
            set {
                this.instanceGuidField = value;
            }
        }
        
        /// <remarks/>
        public System.DateTime Date {
            get {
                return this.dateField;
            }
            set {
                this.dateField = value;
            }
        }
        
        /// <remarks/>
        public int Code {
            get {
                return this.codeField;
            }
            set {
                this.codeField = value;
            }
        }
        
        /// <remarks/>
        public string Message {
            get {
                return this.messageField;
            }
            set {
                this.messageField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class BaseResponseModelOfGetCustomerInformationResponseModel {
        
        private bool isValidField;
        
        private ElvaRiaMediaStoreError errorField;
        
        private GetCustomerInformationResponseModel resultField;
        
        /// <remarks/>
        public bool IsValid {
            get {
                return this.isValidField;
            }
            set {
                this.isValidField = value;
            }
        }
        
        /// <remarks/>
        public ElvaRiaMediaStoreError Error {
            get {
                return this.errorField;
            }
            set {
                this.errorField = value;
            }
        }
        
        /// <remarks/>
        public GetCustomerInformationResponseModel Result {
            get {
                return this.resultField;
            }
            set {
                this.resultField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class User {
        
        private string userGuidField;
        
        private string emailField;
        
        private string usernameField;
        
        private int roleIdField;
        
        private UserRole modeField;
        
        private UserRole roleField;
        
        private string customerGuidField;
        
        private string firstnameField;
        
        private string surnameField;
        
        private string titleField;
        
        private string passwordField;
        
        private bool changePasswordField;
        
        private System.DateTime dateCreatedField;
        
        /// <remarks/>
        public string UserGuid {
            get {
                return this.userGuidField;
            }
            set {
                this.userGuidField = value;
            }
        }
        
        /// <remarks/>
        public string Email {
            get {
                return this.emailField;
            }
            set {
                this.emailField = value;
            }
        }
        
        /// <remarks/>
        public string Username {
            get {
                return this.usernameField;
            }
            set {
                this.usernameField = value;
            }
        }
        
        /// <remarks/>
        public int RoleId {
            get {
                return this.roleIdField;
            }
            set {
                this.roleIdField = value;
            }
        }
        
        /// <remarks/>
        public UserRole Mode {
            get {
                return this.modeField;
            }
            set {
                this.modeField = value;
            }
        }
        
        /// <remarks/>
        public UserRole Role {
            get {
                return this.roleField;
            }
            set {
                this.roleField = value;
            }
        }
        
        /// <remarks/>
        public string CustomerGuid {
            get {
                return this.customerGuidField;
            }
            set {
                this.customerGuidField = value;
            }
        }
        
        /// <remarks/>
        public string Firstname {
            get {
                return this.firstnameField;
            }
            set {
                this.firstnameField = value;
            }
        }
        
        /// <remarks/>
        public string Surname {
            get {
                return this.surnameField;
            }
            set {
                this.surnameField = value;
            }
        }
        
        /// <remarks/>
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        /// <remarks/>
        public string Password {
            get {
                return this.passwordField;
            }
            set {
                this.passwordField = value;
            }
        }
        
        /// <remarks/>
        public bool ChangePassword {
            get {
                return this.changePasswordField;
            }
            set {
                this.changePasswordField = value;
            }
        }
        
        /// <remarks/>
        public System.DateTime DateCreated {
            get {
                return this.dateCreatedField;
            }
            set {
                this.dateCreatedField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class AssetPurchaseDetails {
        
        private string assetGuidField;
        
        private string titleField;
        
        private string seriesField;
        
        private string seriesTitleField;
        
        private int cvcVideoIdField;
        
        private string cvcVideoIdLabelField;
        
        private int fileSizeField;
        
        private string fileSizeLabelField;
        
        private string priceGuidField;
        
        private double priceValueField;
        
        private string priceLabelField;
        
        private bool isTermUpdateField;
        
        private bool hasBeenDownloadedField;

        /// <remarks/>
        public string AssetGuid {
            get {
                return this.assetGuidField;
            }
            set {
                this.assetGuidField = value;
            }
        }
        
        /// <remarks/>
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        /// <remarks/>
        public string Series {
            get {
                return this.seriesField;
            }
            set {
                this.seriesField = value;
            }
        }
        
        /// <remarks/>
        public string SeriesTitle {
            get {
                return this.seriesTitleField;
            }
            set {
                this.seriesTitleField = value;
            }
        }
        
        /// <remarks/>
        public int CvcVideoId {
            get {
                return this.cvcVideoIdField;
            }
            set {
                this.cvcVideoIdField = value;
            }
        }
        
        /// <remarks/>
        public string CvcVideoIdLabel {
            get {
                return this.cvcVideoIdLabelField;
            }
            set {
                this.cvcVideoIdLabelField = value;
            }
        }
        
        /// <remarks/>
        public int FileSize {
            get {
                return this.fileSizeField;
            }
            set {
                this.fileSizeField = value;
            }
        }
        
        /// <remarks/>
        public string FileSizeLabel {
            get {
                return this.fileSizeLabelField;
            }
            set {
                this.fileSizeLabelField = value;
            }
        }
        
        /// <remarks/>
        public string PriceGuid {
            get {
                return this.priceGuidField;
            }
            set {
                this.priceGuidField = value;
            }
        }
        
        /// <remarks/>
        public double PriceValue {
            get {
                return this.priceValueField;
            }
            set {
                this.priceValueField = value;
            }
        }
        
        /// <remarks/>
        public string PriceLabel {
            get {
                return this.priceLabelField;
            }
            set {
                this.priceLabelField = value;
            }
        }
        
        /// <remarks/>
        public bool IsTermUpdate {
            get {
                return this.isTermUpdateField;
            }
            set {
                this.isTermUpdateField = value;
            }
        }
        
        /// <remarks/>
        public bool HasBeenDownloaded {
            get {
                return this.hasBeenDownloadedField;
            }
            set {
                this.hasBeenDownloadedField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class IntendedAudience {
        
        private int audienceCodeField;
        
        private string audienceFromField;
        
        private string audienceToField;
        
        /// <remarks/>
        public int AudienceCode {
            get {
                return this.audienceCodeField;
            }
            set {
                this.audienceCodeField = value;
            }
        }
        
        /// <remarks/>
        public string AudienceFrom {
            get {
                return this.audienceFromField;
            }
            set {
                this.audienceFromField = value;
            }
        }
        
        /// <remarks/>
        public string AudienceTo {
            get {
                return this.audienceToField;
            }
            set {
                this.audienceToField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class Price {
        
        private string priceGuidField;
        
        private double priceValueField;
        
        private string currencyNameField;
        
        /// <remarks/>
        public string PriceGuid {
            get {
                return this.priceGuidField;
            }
            set {
                this.priceGuidField = value;
            }
        }
        
        /// <remarks/>
        public double PriceValue {
            get {
                return this.priceValueField;
            }
            set {
                this.priceValueField = value;
            }
        }
        
        /// <remarks/>
        public string CurrencyName {
            get {
                return this.currencyNameField;
            }
            set {
                this.currencyNameField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class PackageRelation {
        
        private string relationGuidField;
        
        private Package packageField;
        
        private Price priceField;
        
        /// <remarks/>
        public string RelationGuid {
            get {
                return this.relationGuidField;
            }
            set {
                this.relationGuidField = value;
            }
        }
        
        /// <remarks/>
        public Package Package {
            get {
                return this.packageField;
            }
            set {
                this.packageField = value;
            }
        }
        
        /// <remarks/>
        public Price Price {
            get {
                return this.priceField;
            }
            set {
                this.priceField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class BasicVideoResource {
        
        private string resourceGuidField;
        
        private string titleField;
        
        private int fileSizeField;
        
        /// <remarks/>
        public string ResourceGuid {
            get {
                return this.resourceGuidField;
            }
            set {
                this.resourceGuidField = value;
            }
        }
        
        /// <remarks/>
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        /// <remarks/>
        public int FileSize {
            get {
                return this.fileSizeField;
            }
            set {
                this.fileSizeField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class BasicVideoChapter {
        
        private string chapterGuidField;
        
        private string titleField;
        
        private int chapterNumberField;
        
        private int timeInSecondsField;
        
        private string thumbnailUrlField;
        
        /// <remarks/>
        public string ChapterGuid {
            get {
                return this.chapterGuidField;
            }
            set {
                this.chapterGuidField = value;
            }
        }
        
        /// <remarks/>
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        /// <remarks/>
        public int ChapterNumber {
            get {
                return this.chapterNumberField;
            }
            set {
                this.chapterNumberField = value;
            }
        }
        
        /// <remarks/>
        public int TimeInSeconds {
            get {
                return this.timeInSecondsField;
            }
            set {
                this.timeInSecondsField = value;
            }
        }
        
        /// <remarks/>
        public string ThumbnailUrl {
            get {
                return this.thumbnailUrlField;
            }
            set {
                this.thumbnailUrlField = value;
            }
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(DetailedAsset))]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class Asset {
        
        private string assetGuidField;
        
        private string titleField;
        
        private string descriptionField;
        
        private string imageField;
        
        private int downloadsField;
        
        private string subjectGuidField;
        
        private string subjectNameField;
        
        private string seriesGuidField;
        
        private string seriesNameField;
        
        private string filesizeField;
        
        private string libraryGuidField;
        
        private string libraryNameField;
        
        private string libraryInstitutionField;
        
        private string libraryTermField;
        
        private bool hasBeenDownloadedField;
        
        private bool hasClosedCaptionField;
        
        private bool isAvailableField;
        
        private bool isDeletedField;

        /// <remarks/>
        public string AssetGuid {
            get {
                return this.assetGuidField;
            }
            set {
                this.assetGuidField = value;
            }
        }
        
        /// <remarks/>
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        /// <remarks/>
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
            }
        }
        
        /// <remarks/>
        public string Image {
            get {
                return this.imageField;
            }
            set {
                this.imageField = value;
            }
        }
        
        /// <remarks/>
        public int Downloads {
            get {
                return this.downloadsField;
            }
            set {
                this.downloadsField = value;
            }
        }
        
        /// <remarks/>
        public string SubjectGuid {
            get {
                return this.subjectGuidField;
            }
            set {
                this.subjectGuidField = value;
            }
        }
        
        /// <remarks/>
        public string SubjectName {
            get {
                return this.subjectNameField;
            }
            set {
                this.subjectNameField = value;
            }
        }
        
        /// <remarks/>
        public string SeriesGuid {
            get {
                return this.seriesGuidField;
            }
            set {
                this.seriesGuidField = value;
            }
        }
        
        /// <remarks/>
        public string SeriesName {
            get {
                return this.seriesNameField;
            }
            set {
                this.seriesNameField = value;
            }
        }
        
        /// <remarks/>
        public string Filesize {
            get {
                return this.filesizeField;
            }
            set {
                this.filesizeField = value;
            }
        }
        
        /// <remarks/>
        public string LibraryGuid {
            get {
                return this.libraryGuidField;
            }
            set {
                this.libraryGuidField = value;
            }
        }
        
        /// <remarks/>
        public string LibraryName {
            get {
                return this.libraryNameField;
            }
            set {
                this.libraryNameField = value;
            }
        }
        
        /// <remarks/>
        public string LibraryInstitution {
            get {
                return this.libraryInstitutionField;
            }
            set {
                this.libraryInstitutionField = value;
            }
        }
        
        /// <remarks/>
        public string LibraryTerm {
            get {
                return this.libraryTermField;
            }
            set {
                this.libraryTermField = value;
            }
        }
        
        /// <remarks/>
        public bool HasBeenDownloaded {
            get {
                return this.hasBeenDownloadedField;
            }
            set {
                this.hasBeenDownloadedField = value;
            }
        }
        
        /// <remarks/>
        public bool HasClosedCaption {
            get {
                return this.hasClosedCaptionField;
            }
            set {
                this.hasClosedCaptionField = value;
            }
        }
        
        /// <remarks/>
        public bool IsAvailable {
            get {
                return this.isAvailableField;
            }
            set {
                this.isAvailableField = value;
            }
        }
        
        /// <remarks/>
        public bool IsDeleted {
            get {
                return this.isDeletedField;
            }
            set {
                this.isDeletedField = value;
            }
        }
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public partial class DetailedAsset : Asset {
        
        private string distributorGuidField;
        
        private string distributorNameField;
        
        private string publisherField;
        
        private string creatorField;
        
        private string classificationField;
        
        private string productionYearField;
        
        private string durationField;
        
        private string priceGuidField;
        
        private double priceField;
        
        private string keywordsField;
        
        private string filenameField;
        
        private string itemCodeField;
        
        private string trackingCodeField;
        
        private int cvcVideoIdField;
        
        private bool isVideoPreviewEnabledField;
        
        private bool areResourcesAvailableField;
        
        private string producedInField;
        
        private string tagsStringField;
        
        private System.DateTime dateCreatedField;
        
        private BasicVideoChapter[] chaptersField;
        
        private BasicVideoResource[] resourcesField;
        
        private int veaVideoIdField;
        
        private string veaResourceUrlField;
        
        private PackageRelation[] packageRelationsField;
        
        private IntendedAudience intendedAudienceField;
        
        /// <remarks/>
        public string DistributorGuid {
            get {
                return this.distributorGuidField;
            }
            set {
                this.distributorGuidField = value;
            }
        }
        
        /// <remarks/>
        public string DistributorName {
            get {
                return this.distributorNameField;
            }
            set {
                this.distributorNameField = value;
            }
        }
        
        /// <remarks/>
        public string Publisher {
            get {
                return this.publisherField;
            }
            set {
                this.publisherField = value;
            }
        }
        
        /// <remarks/>
        public string Creator {
            get {
                return this.creatorField;
            }
            set {
                this.creatorField = value;
            }
        }
        
        /// <remarks/>
        public string Classification {
            get {
                return this.classificationField;
            }
            set {
                this.classificationField = value;
            }
        }
        
        /// <remarks/>
        public string ProductionYear {
            get {
                return this.productionYearField;
            }
            set {
                this.productionYearField = value;
            }
        }
        
        /// <remarks/>
        public string Duration {
            get {
                return this.durationField;
            }
            set {
                this.durationField = value;
            }
        }
        
        /// <remarks/>
        public string PriceGuid {
            get {
                return this.priceGuidField;
            }
            set {
                this.priceGuidField = value;
            }
        }
        
        /// <remarks/>
        public double Price {
            get {
                return this.priceField;
            }
            set {
                this.priceField = value;
            }
        }
        
        /// <remarks/>
        public string Keywords {
            get {
                return this.keywordsField;
            }
            set {
                this.keywordsField = value;
            }
        }
        
        /// <remarks/>
        public string Filename {
            get {
                return this.filenameField;
            }
            set {
                this.filenameField = value;
            }
        }
        
        /// <remarks/>
        public string ItemCode {
            get {
                return this.itemCodeField;
            }
            set {
                this.itemCodeField = value;
            }
        }
        
        /// <remarks/>
        public string TrackingCode {
            get {
                return this.trackingCodeField;
            }
            set {
                this.trackingCodeField = value;
            }
        }
        
        /// <remarks/>
        public int CvcVideoId {
            get {
                return this.cvcVideoIdField;
            }
            set {
                this.cvcVideoIdField = value;
            }
        }
        
        /// <remarks/>
        public bool IsVideoPreviewEnabled {
            get {
                return this.isVideoPreviewEnabledField;
            }
            set {
                this.isVideoPreviewEnabledField = value;
            }
        }
        
        /// <remarks/>
        public bool AreResourcesAvailable {
            get {
                return this.areResourcesAvailableField;
            }
            set {
                this.areResourcesAvailableField = value;
            }
        }
        
        /// <remarks/>
        public string ProducedIn {
            get {
                return this.producedInField;
            }
            set {
                this.producedInField = value;
            }
        }
        
        /// <remarks/>
        public string TagsString {
            get {
                return this.tagsStringField;
            }
            set {
                this.tagsStringField = value;
            }
        }
        
        /// <remarks/>
        public System.DateTime DateCreated {
            get {
                return this.dateCreatedField;
            }
            set {
                this.dateCreatedField = value;
            }
        }
        
        /// <remarks/>
        public BasicVideoChapter[] Chapters {
            get {
                return this.chaptersField;
            }
            set {
                this.chaptersField = value;
            }
        }
        
        /// <remarks/>
        public BasicVideoResource[] Resources {
            get {
                return this.resourcesField;
            }
            set {
                this.resourcesField = value;
            }
        }
        
        /// <remarks/>
        public int VeaVideoId {
            get {
                return this.veaVideoIdField;
            }
            set {
                this.veaVideoIdField = value;
            }
        }
        
        /// <remarks/>
        public string VeaResourceUrl {
            get {
                return this.veaResourceUrlField;
            }
            set {
                this.veaResourceUrlField = value;
            }
        }
        
        /// <remarks/>
        public PackageRelation[] PackageRelations {
            get {
                return this.packageRelationsField;
            }
            set {
                this.packageRelationsField = value;
            }
        }
        
        /// <remarks/>
        public IntendedAudience IntendedAudience {
            get {
                return this.intendedAudienceField;
            }
            set {
                this.intendedAudienceField = value;
            }
        }
    }
}

#pragma warning restore 1591
