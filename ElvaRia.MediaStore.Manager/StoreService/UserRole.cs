namespace ElvaRia.MediaStore.Manager.StoreService
{
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://storeservices.elvaria.com.au")]
    public enum UserRole {
        
        /// <remarks/>
        Invalid,
        
        /// <remarks/>
        Active,
        
        /// <remarks/>
        Expired,
        
        /// <remarks/>
        DeletedAccount,
    }
}
