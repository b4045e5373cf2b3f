namespace UInstComfirm.BeldaZoLogin
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="BeldaZoLogin.IService1")]
    public interface IService1
    {

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService1/ActivateDevice", ReplyAction="http://tempuri.org/IService1/ActivateDeviceResponse")]
        int ActivateDevice(string userName, string computername, string token);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService1/ActivateUser", ReplyAction="http://tempuri.org/IService1/ActivateUserResponse")]
        int ActivateUser(string userName, string serialnumber, string computername, string token);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService1/AddUser", ReplyAction="http://tempuri.org/IService1/AddUserResponse")]
        int AddUser(string userName, string password, string firstName, string lastName, string language, char productType, string token);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService1/GetUser", ReplyAction="http://tempuri.org/IService1/GetUserResponse")]
        UInstComfirm.BeldaZoLogin.BeldaZoUserInfo GetUser(string username, string computerID, string token);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService1/IsLicenseValid", ReplyAction="http://tempuri.org/IService1/IsLicenseValidResponse")]
        int IsLicenseValid(string username, string computerID, string token);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService1/ResetPassword", ReplyAction="http://tempuri.org/IService1/ResetPasswordResponse")]
        int ResetPassword(string userName, string oldpassword, string newpassword, string token);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService1/RetrievePassword", ReplyAction="http://tempuri.org/IService1/RetrievePasswordResponse")]
        int RetrievePassword(string userName, string token);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService1/ValidateUser", ReplyAction="http://tempuri.org/IService1/ValidateUserResponse")]
        int ValidateUser(string userName, string password, string token);
    }
    
}
