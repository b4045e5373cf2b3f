// Stand-in for the "BeldaZoLogin" sign-in WCF service that UInstComfirm calls; not the real
// server. It serves the calls the client makes, under the same contract name and namespace,
// with basicHttpBinding on http://127.0.0.1:8733/Service1.svc. Users are the lines
// "name password" of the users file named as its argument, read at each call; as a licence
// server stand-in it refuses every licence.
using System;
using System.IO;
using System.ServiceModel;
using System.Threading;

[ServiceContract(Name = "IService1", Namespace = "http://tempuri.org/")]
public interface IService1
{
    [OperationContract]
    int ValidateUser(string userName, string password, string token);

    [OperationContract]
    int IsLicenseValid(string username, string computerID, string token);
}

[ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
public class SignInService : IService1
{
    private readonly string usersFile;

    public SignInService(string usersFile)
    {
        this.usersFile = usersFile;
    }

    /// <summary>1 when the users file holds this name with this password, else 0.</summary>
    public int ValidateUser(string userName, string password, string token)
    {
        if (!File.Exists(usersFile))
            return 0;
        foreach (string line in File.ReadAllLines(usersFile))
        {
            string[] parts = line.Trim().Split(new[] { ' ', '\t' }, 2, StringSplitOptions.RemoveEmptyEntries);
            if (parts.Length == 2 && parts[0] == userName && parts[1].Trim() == password)
                return 1;
        }
        return 0;
    }

    public int IsLicenseValid(string username, string computerID, string token)
    {
        return 0;
    }

    public static void Main(string[] args)
    {
        ServiceHost host = new ServiceHost(new SignInService(Path.GetFullPath(args[0])), new Uri("http://127.0.0.1:8733/Service1.svc"));
        host.AddServiceEndpoint(typeof(IService1), new BasicHttpBinding { HostNameComparisonMode = HostNameComparisonMode.Exact }, "");
        host.Open();
        Console.WriteLine("BeldaZoLogin stand-in on http://127.0.0.1:8733/Service1.svc, users from " + args[0]);
        Thread.Sleep(Timeout.Infinite);
    }
}
