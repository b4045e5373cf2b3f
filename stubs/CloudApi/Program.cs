// Stand-in for the product's cloud web API, which can't be had here: a small HttpListener server
// (run under Mono by stubs/start.sh on 127.0.0.1:5080) serving the calls that the client code makes
// (005 APIWrapper's users, settings and reports calls, 002 MachineUniqueIDs' isSecuredConnection,
// 003's and 007's user, account, settings, device and report calls, v2.1 ones with their JSON
// wrapper, and the sign-up calls that create the users). Users, devices and settings records are
// kept in db.json in the data folder (first argument); the settings files themselves lie in S3
// (moto_server) under each record's XmlFileName. Mail it would send goes to outbox.txt there.
// As a licence server it always refuses: no serial is ever held.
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
        public int ID;
        public string ComputerID = "";
        public int SettingID = -1;
        public bool IsActive = true;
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
        public string SignupType = "normal";
        public string CreatedOn = DateTime.Now.ToString("yyyy-MM-dd");
        public string Version = "";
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
        public int LastDeviceID;
        public List<User> Users = new List<User>();
        public List<Setting> Settings = new List<Setting>();
    }

    public static class Program
    {
        static NameValueCollection config = ConfigurationManager.AppSettings;
        // The languages offered (AvailableLanguage): their ids are those that 003 maps the names to.
        static string[][] languages = {
            new[] { "1", "English", "en-US" }, new[] { "2", "Hindi", "hi" }, new[] { "3", "Korean", "ko" },
            new[] { "4", "Japanese", "ja" }, new[] { "5", "Russian", "ru" }, new[] { "6", "Arabic", "ar-AE" },
            new[] { "7", "Spanish", "es" }, new[] { "8", "Italian", "it" }, new[] { "9", "Bengali", "bn-IN" },
            new[] { "10", "Portuguese", "pt" }, new[] { "11", "Turkish", "tr" }, new[] { "13", "French", "fr" },
            new[] { "14", "Chinese", "zh" }, new[] { "15", "German", "de" } };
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
                foreach (string bucket in new[] { config["S3Bucket"], config["S3PhotoBucket"] })
                    if (!s3.ListBuckets().Buckets.Any(b => b.BucketName == bucket))
                        s3.PutBucket(bucket);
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
                    {
                        // A form body, or the JSON body of the v2.1 calls (003's login sends the user as key1, key2).
                        string posted = new StreamReader(ctx.Request.InputStream).ReadToEnd();
                        bool json = (ctx.Request.ContentType ?? "").StartsWith("application/json");
                        q = HttpUtility.ParseQueryString(json ? "" : posted);
                        if (json)
                            foreach (KeyValuePair<string, string> kv in JsonConvert.DeserializeObject<Dictionary<string, string>>(posted))
                                q[kv.Key == "key1" ? "Username" : kv.Key == "key2" ? "Password" : kv.Key] = kv.Value;
                    }
                    reply = Handle(ctx.Request.Url.AbsolutePath.Trim('/'), q);
                    File.WriteAllText(dbFile, JsonConvert.SerializeObject(db, Formatting.Indented));
                }
                catch (HttpException ex)
                {
                    ctx.Response.StatusCode = ex.GetHttpCode();
                    reply = ex.Message;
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
                case "BeldaZoUserWebApi/AddUser":
                    if (user != null || string.IsNullOrEmpty(q["Username"]))
                        return "-1";
                    return AddUser(q, q["Producttype"], q["SignUpType"] == "1" ? "facebook" : q["SignUpType"] == "2" ? "gplus" : "normal").UserID.ToString();
                case "IMLAdvancedUserSettings/isSecuredConnection":
                    return user != null && !user.SecuredConnection ? "false" : "true";
                case "IMLAdvancedUserSettings/isUserExists":
                    return user == null ? "null" : JsonConvert.SerializeObject(new { user.SignupType });
                case "IMLAdvancedUserSettings/ResetPassword":
                case "BeldaZoUserWebApi/ResetPassword":
                    if (user == null || user.Password != q["Oldpassword"] || string.IsNullOrEmpty(q["Newpassword"]))
                        return "Invalid old password";
                    user.Password = q["Newpassword"];
                    return "Success";
                case "IMLAdvancedUserSettings/AvailableLanguage":
                    return JsonConvert.SerializeObject(languages.Select(l => new { LanguageId = int.Parse(l[0]), Language = l[1], LanguageName = l[1], LanguageCode = l[2] }));
                case "IMLAdvancedUserSettings/UpdateDefaultLanguage":
                    if (user == null || !languages.Any(l => l[1] == q["language"]))
                        throw new HttpException(400, "Failed");
                    user.Language = q["language"];
                    return "Success";
                case "IMLAdvancedUserSettings/UpdateUserLoginWithSocialLogin":
                    if (user == null || string.IsNullOrEmpty(q["password"]))
                        return "Failed";
                    user.Password = q["password"];
                    user.SignupType = q["signUpType"] == "1" ? "facebook" : "gplus";
                    return "Success";
                case "BeldaZoAdvancedSettings/InsertUpdateUserProVer":
                    if (user == null)
                        return "Failed";
                    user.Version = q["Version"] ?? "";
                    return "Success";

                case "v2.1/isUserSecured":
                    return V21(user != null && !user.SecuredConnection ? "false" : "true");
                case "v2.1/LoginAndRetrieveUser":
                    if (user == null || user.Password != q["Password"])
                        throw new HttpException(403, "Forbidden");
                    return V21(Info<BeldaZoUserInfo>(user));
                case "v2.1/AddNewUser":
                    if (user != null)
                        throw new HttpException(409, "This email address is already used with another user. Please enter a different email address.");
                    if (string.IsNullOrEmpty(q["Username"]) || string.IsNullOrEmpty(q["Password"]))
                        return V21(null, "Failed to process your request");
                    return V21(AddUser(q, q["Type"], "normal").UserID.ToString());
                case "v2.1/ResendVerificationMail":
                    return V21(user == null ? "User not found" : Mail(user.Username, "Please verify your e-mail address " + user.Username + "."));

                case "BeldaZoUserWebApi/LoginandRetreiveUser":
                    if (user == null || user.Password != q["Password"])
                        return "Invalid password";
                    AddDevice(user, q["Devicename"]);
                    return JsonConvert.SerializeObject(Info<BeldaZoUserInfo>(user));
                case "BeldaZoUserWebApi/RetreiveUserInfo":
                    if (user == null)
                        return "User not found";
                    BeldaZoUserInfoEx info = Info<BeldaZoUserInfoEx>(user);
                    info.UserPassword = user.Password;
                    info.CreatedOn = user.CreatedOn;
                    info.Used = user.Devices.Count(d => d.IsActive).ToString();
                    return JsonConvert.SerializeObject(info);
                case "BeldaZoUserWebApi/RetrieveUserDetails":
                    return JsonConvert.SerializeObject(new { Serials = new object[0] });
                case "BeldaZoUserWebApi/ActivateSerial":
                    return "Invalid serial number";
                case "BeldaZoUserWebApi/RetrievePassword":
                    return user == null ? "User not found" : Mail(user.Username, "Your password is " + user.Password);
                case "BeldaZoUserWebApi/ActivateDevice":
                    if (user == null || string.IsNullOrEmpty(q["Computername"]))
                        return "Failed";
                    AddDevice(user, q["Computername"]).IsActive = true;
                    return "Success";
                case "BeldaZoUserWebApi/ActivateDevices":
                case "BeldaZoUserWebApi/DeActivateDevices":
                    string[] ids = (q["devices"] ?? "").Split(',');
                    List<Device> listed = user == null ? new List<Device>() : user.Devices.Where(d => ids.Contains(d.ID.ToString())).ToList();
                    listed.ForEach(d => d.IsActive = path.EndsWith("/ActivateDevices"));
                    return listed.Count > 0 ? "Success" : "Failed";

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
                        serviceURL = config["S3ServiceURL"], bucketName = config["S3Bucket"], photoBucketName = config["S3PhotoBucket"] });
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
                    return Mail(q["Email"], string.Join(", ", user.FreeHistory.Select(kv => kv.Key + " " + kv.Value)));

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

        static User AddUser(NameValueCollection q, string product, string signupType)
        {
            User user = new User { UserID = ++db.LastUserID, Username = q["Username"].Trim(), Password = q["Password"] ?? "", FirstName = q["Firstname"] ?? "",
                LastName = q["Lastname"] ?? "", Language = q["Language"] ?? "", Product = product ?? "H", SignupType = signupType };
            db.Users.Add(user);
            return user;
        }

        static T Info<T>(User user) where T : BeldaZoUserInfo, new()
        {
            return new T { UserID = user.UserID, Username = user.Username, Email = user.Username, FirstName = user.FirstName,
                LastName = user.LastName, Language = user.Language, Product = user.Product, Status = "OK" };
        }

        // The answer of a v2.1 call: its content, or the error that the caller reads.
        static string V21(object content, string error = null)
        {
            return JsonConvert.SerializeObject(new { responseStatus = new { status = error == null ? "Success" : "Failed",
                statusCode = error == null ? "200" : "400", errorDescription = error }, responseContent = content });
        }

        static string Mail(string to, string text)
        {
            File.AppendAllText(Path.Combine(dataFolder, "outbox.txt"), DateTime.Now + " to " + to + ": " + text + Environment.NewLine);
            return "Success";
        }

        static Device AddDevice(User user, string computerID)
        {
            Device device = user.Devices.FirstOrDefault(d => d.ComputerID == computerID);
            if (device == null && !string.IsNullOrEmpty(computerID))
            {
                device = new Device { ID = ++db.LastDeviceID, ComputerID = computerID };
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
