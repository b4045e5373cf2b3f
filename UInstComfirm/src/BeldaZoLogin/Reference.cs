namespace UInstComfirm.BeldaZoLogin
{
    // The rest of the "BeldaZoLogin" service reference beside IService1.cs: the user data contract
    // (members as 002's BeldaZoUserInfo), the channel interface and the client.

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="BeldaZoUserInfo", Namespace="http://schemas.datacontract.org/2004/07/BeldaZoLogin")]
    [System.SerializableAttribute()]
    public partial class BeldaZoUserInfo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DaysLeftField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EmailField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FirstNameField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LanguageField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LastNameField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ProductField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string SerialStatusField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StatusField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string SubscriptionField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int UserIDField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string UsernameField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData
        {
            get { return this.extensionDataField; }
            set { this.extensionDataField = value; }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DaysLeft
        {
            get { return this.DaysLeftField; }
            set
            {
                if ((object.ReferenceEquals(this.DaysLeftField, value) != true))
                {
                    this.DaysLeftField = value;
                    this.RaisePropertyChanged("DaysLeft");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Email
        {
            get { return this.EmailField; }
            set
            {
                if ((object.ReferenceEquals(this.EmailField, value) != true))
                {
                    this.EmailField = value;
                    this.RaisePropertyChanged("Email");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FirstName
        {
            get { return this.FirstNameField; }
            set
            {
                if ((object.ReferenceEquals(this.FirstNameField, value) != true))
                {
                    this.FirstNameField = value;
                    this.RaisePropertyChanged("FirstName");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Language
        {
            get { return this.LanguageField; }
            set
            {
                if ((object.ReferenceEquals(this.LanguageField, value) != true))
                {
                    this.LanguageField = value;
                    this.RaisePropertyChanged("Language");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LastName
        {
            get { return this.LastNameField; }
            set
            {
                if ((object.ReferenceEquals(this.LastNameField, value) != true))
                {
                    this.LastNameField = value;
                    this.RaisePropertyChanged("LastName");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Product
        {
            get { return this.ProductField; }
            set
            {
                if ((object.ReferenceEquals(this.ProductField, value) != true))
                {
                    this.ProductField = value;
                    this.RaisePropertyChanged("Product");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string SerialStatus
        {
            get { return this.SerialStatusField; }
            set
            {
                if ((object.ReferenceEquals(this.SerialStatusField, value) != true))
                {
                    this.SerialStatusField = value;
                    this.RaisePropertyChanged("SerialStatus");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Status
        {
            get { return this.StatusField; }
            set
            {
                if ((object.ReferenceEquals(this.StatusField, value) != true))
                {
                    this.StatusField = value;
                    this.RaisePropertyChanged("Status");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Subscription
        {
            get { return this.SubscriptionField; }
            set
            {
                if ((object.ReferenceEquals(this.SubscriptionField, value) != true))
                {
                    this.SubscriptionField = value;
                    this.RaisePropertyChanged("Subscription");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int UserID
        {
            get { return this.UserIDField; }
            set
            {
                if ((this.UserIDField.Equals(value) != true))
                {
                    this.UserIDField = value;
                    this.RaisePropertyChanged("UserID");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Username
        {
            get { return this.UsernameField; }
            set
            {
                if ((object.ReferenceEquals(this.UsernameField, value) != true))
                {
                    this.UsernameField = value;
                    this.RaisePropertyChanged("Username");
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

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public interface IService1Channel : UInstComfirm.BeldaZoLogin.IService1, System.ServiceModel.IClientChannel
    {
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class Service1Client : System.ServiceModel.ClientBase<UInstComfirm.BeldaZoLogin.IService1>, UInstComfirm.BeldaZoLogin.IService1
    {

        public Service1Client()
        {
        }

        public Service1Client(string endpointConfigurationName) :
                base(endpointConfigurationName)
        {
        }

        public Service1Client(string endpointConfigurationName, string remoteAddress) :
                base(endpointConfigurationName, remoteAddress)
        {
        }

        public Service1Client(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) :
                base(endpointConfigurationName, remoteAddress)
        {
        }

        public Service1Client(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) :
                base(binding, remoteAddress)
        {
        }

        public int ActivateDevice(string userName, string computername, string token)
        {
            return base.Channel.ActivateDevice(userName, computername, token);
        }

        public int ActivateUser(string userName, string serialnumber, string computername, string token)
        {
            return base.Channel.ActivateUser(userName, serialnumber, computername, token);
        }

        public int AddUser(string userName, string password, string firstName, string lastName, string language, char productType, string token)
        {
            return base.Channel.AddUser(userName, password, firstName, lastName, language, productType, token);
        }

        public UInstComfirm.BeldaZoLogin.BeldaZoUserInfo GetUser(string username, string computerID, string token)
        {
            return base.Channel.GetUser(username, computerID, token);
        }

        public int IsLicenseValid(string username, string computerID, string token)
        {
            return base.Channel.IsLicenseValid(username, computerID, token);
        }

        public int ResetPassword(string userName, string oldpassword, string newpassword, string token)
        {
            return base.Channel.ResetPassword(userName, oldpassword, newpassword, token);
        }

        public int RetrievePassword(string userName, string token)
        {
            return base.Channel.RetrievePassword(userName, token);
        }

        public int ValidateUser(string userName, string password, string token)
        {
            return base.Channel.ValidateUser(userName, password, token);
        }
    }
}
