namespace BOEMaxInt.svcData {
    using System.Runtime.Serialization;
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CalendarTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    [System.SerializableAttribute()]
    public class CalendarTbl : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string calendarField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string descriptionField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string hourspatternField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set00Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set01Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set02Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set03Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set04Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set05Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set06Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set07Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set08Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set09Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set10Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set11Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set12Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set13Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set14Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set15Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set16Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set17Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set18Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string set19Field;
        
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
        public string calendar {
            get {
                return this.calendarField;
            }
            set {
                if ((object.ReferenceEquals(this.calendarField, value) != true)) {
                    this.calendarField = value;
                    this.RaisePropertyChanged("calendar");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string description {
            get {
                return this.descriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.descriptionField, value) != true)) {
                    this.descriptionField = value;
                    this.RaisePropertyChanged("description");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string hourspattern {
            get {
                return this.hourspatternField;
            }
            set {
                if ((object.ReferenceEquals(this.hourspatternField, value) != true)) {
                    this.hourspatternField = value;
                    this.RaisePropertyChanged("hourspattern");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set00 {
            get {
                return this.set00Field;
            }
            set {
                if ((object.ReferenceEquals(this.set00Field, value) != true)) {
                    this.set00Field = value;
                    this.RaisePropertyChanged("set00");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set01 {
            get {
                return this.set01Field;
            }
            set {
                if ((object.ReferenceEquals(this.set01Field, value) != true)) {
                    this.set01Field = value;
                    this.RaisePropertyChanged("set01");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set02 {
            get {
                return this.set02Field;
            }
            set {
                if ((object.ReferenceEquals(this.set02Field, value) != true)) {
                    this.set02Field = value;
                    this.RaisePropertyChanged("set02");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set03 {
            get {
                return this.set03Field;
            }
            set {
                if ((object.ReferenceEquals(this.set03Field, value) != true)) {
                    this.set03Field = value;
                    this.RaisePropertyChanged("set03");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set04 {
            get {
                return this.set04Field;
            }
            set {
                if ((object.ReferenceEquals(this.set04Field, value) != true)) {
                    this.set04Field = value;
                    this.RaisePropertyChanged("set04");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set05 {
            get {
                return this.set05Field;
            }
            set {
                if ((object.ReferenceEquals(this.set05Field, value) != true)) {
                    this.set05Field = value;
                    this.RaisePropertyChanged("set05");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set06 {
            get {
                return this.set06Field;
            }
            set {
                if ((object.ReferenceEquals(this.set06Field, value) != true)) {
                    this.set06Field = value;
                    this.RaisePropertyChanged("set06");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set07 {
            get {
                return this.set07Field;
            }
            set {
                if ((object.ReferenceEquals(this.set07Field, value) != true)) {
                    this.set07Field = value;
                    this.RaisePropertyChanged("set07");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set08 {
            get {
                return this.set08Field;
            }
            set {
                if ((object.ReferenceEquals(this.set08Field, value) != true)) {
                    this.set08Field = value;
                    this.RaisePropertyChanged("set08");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set09 {
            get {
                return this.set09Field;
            }
            set {
                if ((object.ReferenceEquals(this.set09Field, value) != true)) {
                    this.set09Field = value;
                    this.RaisePropertyChanged("set09");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set10 {
            get {
                return this.set10Field;
            }
            set {
                if ((object.ReferenceEquals(this.set10Field, value) != true)) {
                    this.set10Field = value;
                    this.RaisePropertyChanged("set10");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set11 {
            get {
                return this.set11Field;
            }
            set {
                if ((object.ReferenceEquals(this.set11Field, value) != true)) {
                    this.set11Field = value;
                    this.RaisePropertyChanged("set11");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set12 {
            get {
                return this.set12Field;
            }
            set {
                if ((object.ReferenceEquals(this.set12Field, value) != true)) {
                    this.set12Field = value;
                    this.RaisePropertyChanged("set12");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set13 {
            get {
                return this.set13Field;
            }
            set {
                if ((object.ReferenceEquals(this.set13Field, value) != true)) {
                    this.set13Field = value;
                    this.RaisePropertyChanged("set13");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set14 {
            get {
                return this.set14Field;
            }
            set {
                if ((object.ReferenceEquals(this.set14Field, value) != true)) {
                    this.set14Field = value;
                    this.RaisePropertyChanged("set14");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set15 {
            get {
                return this.set15Field;
            }
            set {
                if ((object.ReferenceEquals(this.set15Field, value) != true)) {
                    this.set15Field = value;
                    this.RaisePropertyChanged("set15");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set16 {
            get {
                return this.set16Field;
            }
            set {
                if ((object.ReferenceEquals(this.set16Field, value) != true)) {
                    this.set16Field = value;
                    this.RaisePropertyChanged("set16");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set17 {
            get {
                return this.set17Field;
            }
            set {
                if ((object.ReferenceEquals(this.set17Field, value) != true)) {
                    this.set17Field = value;
                    this.RaisePropertyChanged("set17");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set18 {
            get {
                return this.set18Field;
            }
            set {
                if ((object.ReferenceEquals(this.set18Field, value) != true)) {
                    this.set18Field = value;
                    this.RaisePropertyChanged("set18");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string set19 {
            get {
                return this.set19Field;
            }
            set {
                if ((object.ReferenceEquals(this.set19Field, value) != true)) {
                    this.set19Field = value;
                    this.RaisePropertyChanged("set19");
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
