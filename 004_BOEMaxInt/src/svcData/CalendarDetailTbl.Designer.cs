namespace BOEMaxInt.svcData {
    using System.Runtime.Serialization;
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CalendarDetailTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    [System.SerializableAttribute()]
    public class CalendarDetailTbl : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field00Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field01Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field02Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field03Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field04Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field05Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field06Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field07Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field08Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field09Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field10Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field11Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field12Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field13Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field14Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field15Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field16Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field17Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field18Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string field19Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag00Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag01Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag02Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag03Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag04Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag05Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag06Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag07Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag08Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag09Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag10Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag11Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag12Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag13Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag14Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag15Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag16Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag17Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag18Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private string flag19Field;
        
        [System.Runtime.Serialization.OptionalField()]
        private decimal hoursField;
        
        [System.Runtime.Serialization.OptionalField()]
        private System.DateTime periodField;
        
        [System.Runtime.Serialization.OptionalField()]
        private int sequenceField;
        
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
        public string field00 {
            get {
                return this.field00Field;
            }
            set {
                if ((object.ReferenceEquals(this.field00Field, value) != true)) {
                    this.field00Field = value;
                    this.RaisePropertyChanged("field00");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field01 {
            get {
                return this.field01Field;
            }
            set {
                if ((object.ReferenceEquals(this.field01Field, value) != true)) {
                    this.field01Field = value;
                    this.RaisePropertyChanged("field01");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field02 {
            get {
                return this.field02Field;
            }
            set {
                if ((object.ReferenceEquals(this.field02Field, value) != true)) {
                    this.field02Field = value;
                    this.RaisePropertyChanged("field02");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field03 {
            get {
                return this.field03Field;
            }
            set {
                if ((object.ReferenceEquals(this.field03Field, value) != true)) {
                    this.field03Field = value;
                    this.RaisePropertyChanged("field03");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field04 {
            get {
                return this.field04Field;
            }
            set {
                if ((object.ReferenceEquals(this.field04Field, value) != true)) {
                    this.field04Field = value;
                    this.RaisePropertyChanged("field04");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field05 {
            get {
                return this.field05Field;
            }
            set {
                if ((object.ReferenceEquals(this.field05Field, value) != true)) {
                    this.field05Field = value;
                    this.RaisePropertyChanged("field05");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field06 {
            get {
                return this.field06Field;
            }
            set {
                if ((object.ReferenceEquals(this.field06Field, value) != true)) {
                    this.field06Field = value;
                    this.RaisePropertyChanged("field06");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field07 {
            get {
                return this.field07Field;
            }
            set {
                if ((object.ReferenceEquals(this.field07Field, value) != true)) {
                    this.field07Field = value;
                    this.RaisePropertyChanged("field07");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field08 {
            get {
                return this.field08Field;
            }
            set {
                if ((object.ReferenceEquals(this.field08Field, value) != true)) {
                    this.field08Field = value;
                    this.RaisePropertyChanged("field08");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field09 {
            get {
                return this.field09Field;
            }
            set {
                if ((object.ReferenceEquals(this.field09Field, value) != true)) {
                    this.field09Field = value;
                    this.RaisePropertyChanged("field09");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field10 {
            get {
                return this.field10Field;
            }
            set {
                if ((object.ReferenceEquals(this.field10Field, value) != true)) {
                    this.field10Field = value;
                    this.RaisePropertyChanged("field10");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field11 {
            get {
                return this.field11Field;
            }
            set {
                if ((object.ReferenceEquals(this.field11Field, value) != true)) {
                    this.field11Field = value;
                    this.RaisePropertyChanged("field11");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field12 {
            get {
                return this.field12Field;
            }
            set {
                if ((object.ReferenceEquals(this.field12Field, value) != true)) {
                    this.field12Field = value;
                    this.RaisePropertyChanged("field12");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field13 {
            get {
                return this.field13Field;
            }
            set {
                if ((object.ReferenceEquals(this.field13Field, value) != true)) {
                    this.field13Field = value;
                    this.RaisePropertyChanged("field13");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field14 {
            get {
                return this.field14Field;
            }
            set {
                if ((object.ReferenceEquals(this.field14Field, value) != true)) {
                    this.field14Field = value;
                    this.RaisePropertyChanged("field14");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field15 {
            get {
                return this.field15Field;
            }
            set {
                if ((object.ReferenceEquals(this.field15Field, value) != true)) {
                    this.field15Field = value;
                    this.RaisePropertyChanged("field15");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field16 {
            get {
                return this.field16Field;
            }
            set {
                if ((object.ReferenceEquals(this.field16Field, value) != true)) {
                    this.field16Field = value;
                    this.RaisePropertyChanged("field16");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field17 {
            get {
                return this.field17Field;
            }
            set {
                if ((object.ReferenceEquals(this.field17Field, value) != true)) {
                    this.field17Field = value;
                    this.RaisePropertyChanged("field17");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field18 {
            get {
                return this.field18Field;
            }
            set {
                if ((object.ReferenceEquals(this.field18Field, value) != true)) {
                    this.field18Field = value;
                    this.RaisePropertyChanged("field18");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string field19 {
            get {
                return this.field19Field;
            }
            set {
                if ((object.ReferenceEquals(this.field19Field, value) != true)) {
                    this.field19Field = value;
                    this.RaisePropertyChanged("field19");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag00 {
            get {
                return this.flag00Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag00Field, value) != true)) {
                    this.flag00Field = value;
                    this.RaisePropertyChanged("flag00");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag01 {
            get {
                return this.flag01Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag01Field, value) != true)) {
                    this.flag01Field = value;
                    this.RaisePropertyChanged("flag01");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag02 {
            get {
                return this.flag02Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag02Field, value) != true)) {
                    this.flag02Field = value;
                    this.RaisePropertyChanged("flag02");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag03 {
            get {
                return this.flag03Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag03Field, value) != true)) {
                    this.flag03Field = value;
                    this.RaisePropertyChanged("flag03");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag04 {
            get {
                return this.flag04Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag04Field, value) != true)) {
                    this.flag04Field = value;
                    this.RaisePropertyChanged("flag04");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag05 {
            get {
                return this.flag05Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag05Field, value) != true)) {
                    this.flag05Field = value;
                    this.RaisePropertyChanged("flag05");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag06 {
            get {
                return this.flag06Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag06Field, value) != true)) {
                    this.flag06Field = value;
                    this.RaisePropertyChanged("flag06");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag07 {
            get {
                return this.flag07Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag07Field, value) != true)) {
                    this.flag07Field = value;
                    this.RaisePropertyChanged("flag07");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag08 {
            get {
                return this.flag08Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag08Field, value) != true)) {
                    this.flag08Field = value;
                    this.RaisePropertyChanged("flag08");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag09 {
            get {
                return this.flag09Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag09Field, value) != true)) {
                    this.flag09Field = value;
                    this.RaisePropertyChanged("flag09");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag10 {
            get {
                return this.flag10Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag10Field, value) != true)) {
                    this.flag10Field = value;
                    this.RaisePropertyChanged("flag10");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag11 {
            get {
                return this.flag11Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag11Field, value) != true)) {
                    this.flag11Field = value;
                    this.RaisePropertyChanged("flag11");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag12 {
            get {
                return this.flag12Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag12Field, value) != true)) {
                    this.flag12Field = value;
                    this.RaisePropertyChanged("flag12");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag13 {
            get {
                return this.flag13Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag13Field, value) != true)) {
                    this.flag13Field = value;
                    this.RaisePropertyChanged("flag13");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag14 {
            get {
                return this.flag14Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag14Field, value) != true)) {
                    this.flag14Field = value;
                    this.RaisePropertyChanged("flag14");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag15 {
            get {
                return this.flag15Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag15Field, value) != true)) {
                    this.flag15Field = value;
                    this.RaisePropertyChanged("flag15");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag16 {
            get {
                return this.flag16Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag16Field, value) != true)) {
                    this.flag16Field = value;
                    this.RaisePropertyChanged("flag16");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag17 {
            get {
                return this.flag17Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag17Field, value) != true)) {
                    this.flag17Field = value;
                    this.RaisePropertyChanged("flag17");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag18 {
            get {
                return this.flag18Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag18Field, value) != true)) {
                    this.flag18Field = value;
                    this.RaisePropertyChanged("flag18");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string flag19 {
            get {
                return this.flag19Field;
            }
            set {
                if ((object.ReferenceEquals(this.flag19Field, value) != true)) {
                    this.flag19Field = value;
                    this.RaisePropertyChanged("flag19");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal hours {
            get {
                return this.hoursField;
            }
            set {
                if ((this.hoursField.Equals(value) != true)) {
                    this.hoursField = value;
                    this.RaisePropertyChanged("hours");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime period {
            get {
                return this.periodField;
            }
            set {
                if ((this.periodField.Equals(value) != true)) {
                    this.periodField = value;
                    this.RaisePropertyChanged("period");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int sequence {
            get {
                return this.sequenceField;
            }
            set {
                if ((this.sequenceField.Equals(value) != true)) {
                    this.sequenceField = value;
                    this.RaisePropertyChanged("sequence");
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
