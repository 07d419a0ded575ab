namespace CYRINO.ProductData.VisualProductDataService {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ProductLevels", Namespace="http://tempuri.org/")]
    public enum ProductLevels {
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        brand,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        productType,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        series,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        webpage,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        photometry,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        photometryWithWhitelist,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ProductTypes", Namespace="http://tempuri.org/")]
    public enum ProductTypes {
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        luminaire,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        control,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        all,
    }
}
