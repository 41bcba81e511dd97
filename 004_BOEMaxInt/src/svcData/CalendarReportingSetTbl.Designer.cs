namespace BOEMaxInt.svcData {
    using System.Runtime.Serialization;
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CalendarReportingSetTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    [System.SerializableAttribute()]
    public class CalendarReportingSetTbl : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string reportingsetField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string reportingsetdescriptionField;
        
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
        public string reportingset {
            get {
                return this.reportingsetField;
            }
            set {
                if ((object.ReferenceEquals(this.reportingsetField, value) != true)) {
                    this.reportingsetField = value;
                    this.RaisePropertyChanged("reportingset");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string reportingsetdescription {
            get {
                return this.reportingsetdescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.reportingsetdescriptionField, value) != true)) {
                    this.reportingsetdescriptionField = value;
                    this.RaisePropertyChanged("reportingsetdescription");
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
