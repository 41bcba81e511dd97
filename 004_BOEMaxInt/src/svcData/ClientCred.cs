namespace BOEMaxInt.svcData
{
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Runtime.Serialization;


    [DebuggerStepThrough()]
    [GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [Serializable()]
    [DataContractAttribute(Name = "ClientCred", Namespace = "http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    public partial class ClientCred : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [OptionalFieldAttribute()]
        private string PassWordField;

        [OptionalFieldAttribute()]
        private string ProfileIDField;

        [OptionalFieldAttribute()]
        private DataTablesSystemModeValue SystemModeField;

        [OptionalFieldAttribute()]
        private string UserNameField;

        [BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute()]
        public string PassWord
        {
            get
            {
                return this.PassWordField;
            }
            set
            {
                if ((object.ReferenceEquals(this.PassWordField, value) != true))
                {
                    this.PassWordField = value;
                    this.RaisePropertyChanged("PassWord");
                }
            }
        }

        [DataMemberAttribute()]
        public string ProfileID
        {
            get
            {
                return this.ProfileIDField;
            }
            set
            {
                if ((object.ReferenceEquals(this.ProfileIDField, value) != true))
                {
                    this.ProfileIDField = value;
                    this.RaisePropertyChanged("ProfileID");
                }
            }
        }

        [DataMemberAttribute()]
        public DataTablesSystemModeValue SystemMode
        {
            get
            {
                return this.SystemModeField;
            }
            set
            {
                if ((this.SystemModeField.Equals(value) != true))
                {
                    this.SystemModeField = value;
                    this.RaisePropertyChanged("SystemMode");
                }
            }
        }

        [DataMemberAttribute()]
        public string UserName
        {
            get
            {
                return this.UserNameField;
            }
            set
            {
                if ((object.ReferenceEquals(this.UserNameField, value) != true))
                {
                    this.UserNameField = value;
                    this.RaisePropertyChanged("UserName");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
