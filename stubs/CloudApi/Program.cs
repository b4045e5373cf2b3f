// Stand-in for the product's cloud web API, which can't be had here: a small HttpListener server
// (run under Mono by stubs/start.sh on 127.0.0.1:5080) serving the calls that the client code makes
// (005 APIWrapper's users, settings and reports calls, 002 MachineUniqueIDs' isSecuredConnection,
// and the sign-up call AddNewUser that creates the users). Users, devices and settings records are
// kept in db.json in the data folder (first argument); the settings files themselves lie in S3
// (s3rver) under each record's XmlFileName. As a licence server it always refuses.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web;
using Amazon.S3;
using Amazon.S3.Model;
using BeldaZoTree;
using Newtonsoft.Json;

namespace CloudApi
{
    public class Device
    {
        public string ComputerID = "";
        public int SettingID = -1;
    }

    public class User
    {
        public int UserID;
        public string Username = "";
        public string Password = "";
        public string FirstName = "";
        public string LastName = "";
        public string Language = "";
        public string Product = "H";
        public bool SecuredConnection = true;
        public List<Device> Devices = new List<Device>();
        public Dictionary<string, int> FreeHistory = new Dictionary<string, int>();
    }

    public class Setting
    {
        public int UserID;
        public int SettingID;
        public string FriendlyName = "";
        public string Description = "";
        public string XmlFileName = "";
    }

    public class Db
    {
        public int LastUserID;
        public int LastSettingID;
        public List<User> Users = new List<User>();
        public List<Setting> Settings = new List<Setting>();
    }

    public static class Program
    {
        static NameValueCollection config = ConfigurationManager.AppSettings;
        static string dataFolder;
        static Db db;

        public static void Main(string[] args)
        {
            dataFolder = Path.GetFullPath(args.Length > 0 ? args[0] : "data");
            Directory.CreateDirectory(dataFolder);
            string dbFile = Path.Combine(dataFolder, "db.json");
            db = File.Exists(dbFile) ? JsonConvert.DeserializeObject<Db>(File.ReadAllText(dbFile)) : new Db();
            using (AmazonS3Client s3 = S3())
            {
                if (!s3.ListBuckets().Buckets.Any(b => b.BucketName == config["S3Bucket"]))
                    s3.PutBucket(config["S3Bucket"]);
            }

            HttpListener listener = new HttpListener();
            listener.Prefixes.Add(config["Prefix"]);
            listener.Start();
            Console.WriteLine("Cloud API stand-in on " + config["Prefix"] + ", data in " + dataFolder);
            while (true)
            {
                HttpListenerContext ctx = listener.GetContext();
                string reply;
                try
                {
                    NameValueCollection q = ctx.Request.QueryString;
                    if (ctx.Request.HttpMethod == "POST")
                        q = HttpUtility.ParseQueryString(new StreamReader(ctx.Request.InputStream).ReadToEnd());
                    reply = Handle(ctx.Request.Url.AbsolutePath.Trim('/'), q);
                    File.WriteAllText(dbFile, JsonConvert.SerializeObject(db, Formatting.Indented));
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex);
                    reply = "Failed to process Api";
                }
                Console.WriteLine(ctx.Request.HttpMethod + " " + ctx.Request.Url.AbsolutePath + " -> " + (reply == null ? "404" : reply.Length + " chars"));
                if (reply == null)
                {
                    ctx.Response.StatusCode = 404;
                    reply = "Not found";
                }
                byte[] body = Encoding.UTF8.GetBytes(reply);
                ctx.Response.ContentType = "text/plain; charset=utf-8";
                ctx.Response.OutputStream.Write(body, 0, body.Length);
                ctx.Response.Close();
            }
        }

        static string Handle(string path, NameValueCollection q)
        {
            User user = db.Users.FirstOrDefault(u => string.Equals(u.Username, q["Username"], StringComparison.OrdinalIgnoreCase))
                     ?? db.Users.FirstOrDefault(u => u.UserID.ToString() == q["Userid"]);
            switch (path)
            {
                case "IMLAdvancedUserSettings/AddNewUser":
                    if (user != null || string.IsNullOrEmpty(q["Username"]))
                        return "-1";
                    user = new User { UserID = ++db.LastUserID, Username = q["Username"].Trim(), Password = q["Password"] ?? "",
                        FirstName = q["Firstname"] ?? "", LastName = q["Lastname"] ?? "", Language = q["Language"] ?? "", Product = q["Producttype"] ?? "H" };
                    db.Users.Add(user);
                    return user.UserID.ToString();
                case "IMLAdvancedUserSettings/isSecuredConnection":
                    return user != null && !user.SecuredConnection ? "false" : "true";

                case "BeldaZoUserWebApi/LoginandRetreiveUser":
                    if (user == null || user.Password != q["Password"])
                        return "Invalid password";
                    AddDevice(user, q["Devicename"]);
                    return JsonConvert.SerializeObject(new BeldaZoUserInfo { UserID = user.UserID, Username = user.Username, Email = user.Username,
                        FirstName = user.FirstName, LastName = user.LastName, Language = user.Language, Product = user.Product, Status = "OK" });
                case "BeldaZoUserWebApi/ActivateDevice":
                    if (user == null || string.IsNullOrEmpty(q["Computername"]))
                        return "Failed";
                    AddDevice(user, q["Computername"]);
                    return "Success";

                case "BeldaZoSettingsWebApi/IsLicenseValid":
                    return "License not valid";
                case "BeldaZoSettingsWebApi/GetBlocksAllowed":
                    return config["BlocksAllowed"];
                case "BeldaZoSettingsWebApi/IsNewVersionAvailable":
                    Version old;
                    if (Version.TryParse(q["Oldversion"], out old) && old >= Version.Parse(config["LatestVersion"]))
                        return "";
                    return JsonConvert.SerializeObject(new { versionStr = config["LatestVersion"], downloadURL = config["LatestVersionURL"] });
                case "BeldaZoSettingsWebApi/GetAmazonCredentials":
                    return JsonConvert.SerializeObject(new { accessKey = config["S3AccessKey"], secretKey = config["S3SecretKey"],
                        serviceURL = config["S3ServiceURL"], bucketName = config["S3Bucket"] });
                case "BeldaZoSettingsWebApi/UpdateFreeVersionHistory":
                    if (user == null)
                        return "Failed";
                    foreach (string key in new[] { "UrlsVisited", "UrlsBlocked", "CategoriesBlocked", "AppsBlocked", "SMSLog", "CallLog", "GeoLocation" })
                    {
                        int n, total;
                        user.FreeHistory.TryGetValue(key, out total);
                        user.FreeHistory[key] = total + (int.TryParse(q[key], out n) ? n : 0);
                    }
                    return "Success";
                case "BeldaZoSettingsWebApi/SendFreeHistory":
                    if (user == null)
                        return "Failed";
                    File.AppendAllText(Path.Combine(dataFolder, "outbox.txt"), DateTime.Now + " to " + q["Email"] + ": "
                        + string.Join(", ", user.FreeHistory.Select(kv => kv.Key + " " + kv.Value)) + Environment.NewLine);
                    return "Success";

                case "BeldaZoSettingsWebApi/GetSettingsObject":
                    return Json(db.Settings.FirstOrDefault(s => user != null && s.UserID == user.UserID && s.SettingID.ToString() == q["Settingid"]));
                case "BeldaZoSettingsWebApi/GetSettingsFile":
                    return Json(SettingOf(user, q["Computerid"]) ?? db.Settings.FirstOrDefault(s => user != null && s.UserID == user.UserID));
                case "BeldaZoSettingsWebApi/MakeandReturnDefaultSetting":
                    return Json(user == null ? null : MakeDefault(user, q));
                case "BeldaZoSettingsWebApi/MakeDefaultforThisComputer":
                    Setting named = db.Settings.FirstOrDefault(s => user != null && s.UserID == user.UserID && s.FriendlyName == q["SettingName"]);
                    if (named == null || string.IsNullOrEmpty(q["Computerid"]))
                        return "Failed";
                    AddDevice(user, q["Computerid"]).SettingID = named.SettingID;
                    return "Success";
                case "BeldaZoSettingsWebApi/UpdateSetting":
                    Setting upd = db.Settings.FirstOrDefault(s => user != null && s.UserID == user.UserID && s.SettingID.ToString() == q["Settingid"]);
                    if (upd == null)
                        return "Failed";
                    upd.FriendlyName = q["Friendlyname"] ?? "";
                    upd.Description = q["Description"] ?? "";
                    return "Success";
                case "BeldaZoSettingsWebApi/IsUpdateAvailable":
                    Setting current = SettingOf(user, q["Computerid"]);
                    DateTime since;
                    if (current == null)
                        return "No";
                    if (!DateTime.TryParseExact(q["Lastfetchdate"], "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, out since))
                        return "Yes";
                    using (AmazonS3Client s3 = S3())
                        return s3.GetObjectMetadata(config["S3Bucket"], current.XmlFileName).LastModified > since ? "Yes" : "No";

                case "BeldaZoReportWebApi/UploadBlockingReport":
                case "BeldaZoReportWebApi/UploadUsageReport":
                    File.AppendAllText(Path.Combine(dataFolder, path.Split('/')[1] + ".txt"), q["Records"] + Environment.NewLine);
                    return "Success";
            }
            return null;
        }

        static Device AddDevice(User user, string computerID)
        {
            Device device = user.Devices.FirstOrDefault(d => d.ComputerID == computerID);
            if (device == null && !string.IsNullOrEmpty(computerID))
            {
                device = new Device { ComputerID = computerID };
                user.Devices.Add(device);
            }
            return device;
        }

        static Setting SettingOf(User user, string computerID)
        {
            Device device = user == null ? null : user.Devices.FirstOrDefault(d => d.ComputerID == computerID);
            return device == null ? null : db.Settings.FirstOrDefault(s => s.SettingID == device.SettingID);
        }

        // The computer's settings; with Createnew=True, or when the user has none, a new record
        // (copied from Settingidtocopy, else empty settings) that becomes the computer's.
        static Setting MakeDefault(User user, NameValueCollection q)
        {
            bool createNew = string.Equals(q["Createnew"], "True", StringComparison.OrdinalIgnoreCase);
            Setting setting = createNew ? null : SettingOf(user, q["Devicename"]) ?? db.Settings.FirstOrDefault(s => s.UserID == user.UserID);
            if (setting == null)
            {
                Setting source = db.Settings.FirstOrDefault(s => s.UserID == user.UserID && s.SettingID.ToString() == q["Settingidtocopy"]);
                setting = new Setting { UserID = user.UserID, SettingID = ++db.LastSettingID,
                    FriendlyName = string.IsNullOrEmpty(q["Newname"]) ? "Default" : q["Newname"], Description = q["Newdesc"] ?? "" };
                setting.XmlFileName = "settings/" + user.UserID + "/" + setting.SettingID + ".xml";
                using (AmazonS3Client s3 = S3())
                {
                    if (source != null)
                        s3.CopyObject(config["S3Bucket"], source.XmlFileName, config["S3Bucket"], setting.XmlFileName);
                    else
                    {
                        BeldaZoData empty = new BeldaZoData();
                        MemoryStream ms = new MemoryStream();
                        BeldaZoData.SaveToXMLData(ref empty, ref ms);
                        s3.PutObject(new PutObjectRequest { BucketName = config["S3Bucket"], Key = setting.XmlFileName,
                            InputStream = new MemoryStream(ms.ToArray()), UseChunkEncoding = false });
                    }
                }
                db.Settings.Add(setting);
            }
            Device device = AddDevice(user, q["Devicename"]);
            if (device != null)
                device.SettingID = setting.SettingID;
            return setting;
        }

        static string Json(Setting setting)
        {
            return setting == null ? "" : JsonConvert.SerializeObject(setting);
        }

        static AmazonS3Client S3()
        {
            return new AmazonS3Client(config["S3AccessKey"], config["S3SecretKey"],
                new AmazonS3Config { ServiceURL = config["S3ServiceURL"], ForcePathStyle = true });
        }
    }
}
