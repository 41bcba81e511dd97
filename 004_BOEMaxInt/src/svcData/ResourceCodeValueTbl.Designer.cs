namespace BOEMaxInt.svcData {
    using System.Runtime.Serialization;
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ResourceCodeValueTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    [System.SerializableAttribute()]
    public class ResourceCodeValueTbl : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.Nullable<int> codefieldidField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string codepromptField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string resourcecodeField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string valueField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> codefieldid {
            get {
                return this.codefieldidField;
            }
            set {
                if ((this.codefieldidField.Equals(value) != true)) {
                    this.codefieldidField = value;
                    this.RaisePropertyChanged("codefieldid");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string codeprompt {
            get {
                return this.codepromptField;
            }
            set {
                if ((object.ReferenceEquals(this.codepromptField, value) != true)) {
                    this.codepromptField = value;
                    this.RaisePropertyChanged("codeprompt");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string resourcecode {
            get {
                return this.resourcecodeField;
            }
            set {
                if ((object.ReferenceEquals(this.resourcecodeField, value) != true)) {
                    this.resourcecodeField = value;
                    this.RaisePropertyChanged("resourcecode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string value {
            get {
                return this.valueField;
            }
            set {
                if ((object.ReferenceEquals(this.valueField, value) != true)) {
                    this.valueField = value;
                    this.RaisePropertyChanged("value");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
