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
        public string FriendlyName = "";
        public string CreatedOn = DateTime.Now.ToString("yyyy-MM-dd");
        public string Photo = "";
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
        public int EmailOption;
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
        public string Language = "English";
    }

    // One row of an uploaded report (Records is a JSON array of them): the day (yyyy-MM-dd), the user,
    // the device (its computer ID), the kind (site, app, call, sms, keyword, category) and the name
    // (address, program, number, keyword or category). Blocked tells the blocking from the usage report.
    public class ReportRow
    {
        public string Date = "";
        public int UserID;
        public string Device = "";
        public string Kind = "";
        public string Name = "";
        public bool Blocked;
    }

    public class Db
    {
        public int LastUserID;
        public int LastSettingID;
        public int LastDeviceID;
        public List<User> Users = new List<User>();
        public List<Setting> Settings = new List<Setting>();
        public List<ReportRow> Reports = new List<ReportRow>();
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
            // One default profile per language, under user 0 with the language's id, that new profiles copy.
            db.LastSettingID = Math.Max(db.LastSettingID, languages.Max(l => int.Parse(l[0])));
            foreach (string[] l in languages.Where(l => !db.Settings.Any(s => s.UserID == 0 && s.SettingID.ToString() == l[0])))
                db.Settings.Add(NewSetting(0, int.Parse(l[0]), null, l[1] + " default", "Standard settings for BeldaZo", l[1]));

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
            // The installer that 003 downloads (another program, not in the project): a blank placeholder of its size.
            if (path == new Uri(config["LatestVersionURL"]).AbsolutePath.Trim('/'))
                return new string('\0', int.Parse(config["LatestVersionSize"]));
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
                        return "null";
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
                    int owner = q["Userid"] == "0" ? 0 : user != null ? user.UserID : -1;
                    return Json(db.Settings.FirstOrDefault(s => s.UserID == owner && s.SettingID.ToString() == q["Settingid"]));
                case "BeldaZoSettingsWebApi/GetSettingsListComplete":
                    return JsonConvert.SerializeObject(db.Settings.Where(s => user != null && s.UserID == user.UserID)
                        .Select(s => new { ID = s.SettingID, s.FriendlyName, s.Description }));
                case "BeldaZoSettingsWebApi/AssignSettingToDevice":
                    Setting assigned = db.Settings.FirstOrDefault(s => user != null && s.UserID == user.UserID && s.SettingID.ToString() == q["Settingid"]);
                    if (assigned == null || string.IsNullOrEmpty(q["Devicename"]))
                        return "Failed";
                    Device target = AddDevice(user, q["Devicename"]);
                    target.SettingID = assigned.SettingID;
                    target.FriendlyName = q["Friendlyname"] ?? target.FriendlyName;
                    return "Success";
                case "BeldaZoSettingsWebApi/RemoveSetting":
                    Setting removed = db.Settings.FirstOrDefault(s => user != null && s.UserID == user.UserID && s.SettingID.ToString() == q["Settingid"]);
                    if (removed == null)
                        return "Settings not found";
                    db.Settings.Remove(removed);
                    user.Devices.Where(d => d.SettingID == removed.SettingID).ToList().ForEach(d => d.SettingID = -1);
                    using (AmazonS3Client s3 = S3())
                        s3.DeleteObject(config["S3Bucket"], removed.XmlFileName);
                    return "Success";
                case "BeldaZoAdvancedSettings/CopyLanguageSetting":
                    Setting copied = db.Settings.FirstOrDefault(s => s.UserID.ToString() == q["SettingUserid"] && s.SettingID.ToString() == q["Settingid"]);
                    if (user == null || copied == null || (copied.UserID != 0 && copied.UserID != user.UserID))
                        return "Failed";
                    db.Settings.Add(NewSetting(user.UserID, ++db.LastSettingID, copied, q["Settingsname"], q["Description"], q["languageCode"]));
                    return "Success";
                case "BeldaZoAdvancedSettings/GetSettingsLanguage":
                    Setting ofLanguage = db.Settings.FirstOrDefault(s => s.SettingID.ToString() == q["SettingsId"]);
                    return ofLanguage == null ? null : ofLanguage.Language;

                case "BeldaZoSettingsWebApi/GetDevicesForUser":
                    string search = q["Searchstr"] ?? "";
                    return JsonConvert.SerializeObject((user == null ? new List<Device>() : user.Devices)
                        .Where(d => d.FriendlyName.IndexOf(search, StringComparison.OrdinalIgnoreCase) >= 0 || d.ComputerID.IndexOf(search, StringComparison.OrdinalIgnoreCase) >= 0)
                        .Where(d => q["Activefilter"] == "1" ? d.IsActive : q["Activefilter"] == "2" ? !d.IsActive : q["Activefilter"] != "4")
                        .Select(d => new { ID = d.ID.ToString(), user.UserID, DeviceName = d.ComputerID, d.FriendlyName, d.CreatedOn, DeviceType = "Windows",
                            IsActive = d.IsActive ? "Yes" : "No", d.Photo, SettingsName = SettingOf(user, d.ComputerID) == null ? "" : SettingOf(user, d.ComputerID).FriendlyName }));
                case "BeldaZoSettingsWebApi/UpdateDevice":
                    User holder = db.Users.FirstOrDefault(u => u.Devices.Any(d => d.ID.ToString() == q["Deviceid"]));
                    if (holder == null)
                        return "Failed";
                    Device updated = holder.Devices.First(d => d.ID.ToString() == q["Deviceid"]);
                    updated.FriendlyName = string.IsNullOrEmpty(q["Devicename"]) ? updated.FriendlyName : q["Devicename"];
                    updated.Photo = string.IsNullOrEmpty(q["Photourl"]) ? updated.Photo : q["Photourl"];
                    if (db.Settings.Any(s => s.UserID == holder.UserID && s.SettingID.ToString() == q["Settingid"]))
                        updated.SettingID = int.Parse(q["Settingid"]);
                    return "Success";
                case "BeldaZoSettingsWebApi/RemoveDevice":
                    return user != null && user.Devices.RemoveAll(d => d.ComputerID == q["ComputerID"]) > 0 ? "Success" : "Failed";
                case "BeldaZoSettingsWebApi/GetDailyEmailoption":
                    return user == null ? "Failed" : user.EmailOption.ToString();
                case "BeldaZoSettingsWebApi/UpdateDailyEmailoption":
                    int option;
                    if (user == null || !int.TryParse(q["Sendoption"], out option))
                        return "Failed";
                    user.EmailOption = option;
                    return "Success";
                case "BeldaZoSettingsWebApi/FetchFreehistory":
                    if (user == null)
                        return "Failed";
                    Func<string, int> count = key => user.FreeHistory.ContainsKey(key) ? user.FreeHistory[key] : 0;
                    return JsonConvert.SerializeObject(new { UrlVisited = count("UrlsVisited"), UrlBlocked = count("UrlsBlocked"), CategoryBlocked = count("CategoriesBlocked"),
                        AppsBlocked = count("AppsBlocked"), CallLog = count("CallLog"), SMSLog = count("SMSLog"), GeoLocation = count("GeoLocation"), user.UserID });
                case "BeldaZoSettingsWebApi/CompareVersions":
                    return "New";
                case "BeldaZoSettingsWebApi/getCurrentexeVersionInfo":
                    return config["LatestVersionSize"];
                case "BeldaZoSettingsWebApi/sendFileUrli":
                    return "url=" + Uri.EscapeDataString(config["LatestVersionURL"]) + "&version=" + Uri.EscapeDataString(config["LatestVersion"]);
                case "BeldaZoSettingsWebApi/GetSettingsFile":
                    return Json(SettingOf(user, q["Computerid"]) ?? db.Settings.FirstOrDefault(s => user != null && s.UserID == user.UserID));
                case "BeldaZoAdvancedSettings/CreateNewLanguageSettings":
                    // Without Createnew=True only the computer's own settings, or null when it has none.
                    if (!string.Equals(q["Createnew"], "True", StringComparison.OrdinalIgnoreCase))
                        return JsonConvert.SerializeObject(SettingOf(user, q["Devicename"]));
                    goto case "BeldaZoSettingsWebApi/MakeandReturnDefaultSetting";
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
                    List<ReportRow> rows = JsonConvert.DeserializeObject<List<ReportRow>>(q["Records"]);
                    rows.ForEach(r => r.Blocked = path.EndsWith("BlockingReport"));
                    db.Reports.AddRange(rows);
                    return "Success";
            }
            return path.StartsWith("BeldaZoReportWebApi/") ? Report(path.Substring("BeldaZoReportWebApi/".Length), user, q) : null;
        }

        // 003's report reads, over the user's rows of the last Range days, of the Device when one is given.
        static string Report(string name, User user, NameValueCollection q)
        {
            int range;
            int.TryParse(q["Range"], out range);
            string since = DateTime.Today.AddDays(1 - range).ToString("yyyy-MM-dd");
            List<ReportRow> rows = db.Reports.Where(r => user != null && r.UserID == user.UserID && string.CompareOrdinal(r.Date, since) >= 0
                && (string.IsNullOrEmpty(q["Device"]) || r.Device == q["Device"])).ToList();
            Func<string, bool, List<ReportRow>> of = (kind, blocked) => rows.Where(r => r.Kind == kind && r.Blocked == blocked).ToList();
            Func<string, object> perDay = kind => rows.Where(r => r.Kind == kind).GroupBy(r => r.Date).OrderBy(g => g.Key)
                .Select(g => new { LogDate = g.Key, LogCount = g.Count(r => !r.Blocked).ToString(), BlockedCount = g.Count(r => r.Blocked).ToString() });
            Func<List<ReportRow>, Func<ReportRow, string>, string, List<Dictionary<string, string>>> top = (list, key, field) => list.GroupBy(key)
                .OrderByDescending(g => g.Count()).Take(10).Select(g => new Dictionary<string, string> { { field, g.Key }, { "Count", g.Count().ToString() } }).ToList();
            List<ReportRow> blocked = rows.Where(r => r.Blocked).ToList();
            switch (name)
            {
                case "CallsPerDay": return JsonConvert.SerializeObject(perDay("call"));
                case "SitesPerDay": return JsonConvert.SerializeObject(perDay("site"));
                case "AppsPerDay": return JsonConvert.SerializeObject(perDay("app"));
                case "SMSPerDay":
                    return JsonConvert.SerializeObject(of("sms", false).GroupBy(r => r.Date).OrderBy(g => g.Key).Select(g => new { LogDate = g.Key, Count = g.Count().ToString() }));
                case "Top10SitesUsed": return JsonConvert.SerializeObject(top(of("site", false), r => r.Name, "URL"));
                case "Top10SitesBlocked": return JsonConvert.SerializeObject(top(of("site", true), r => r.Name, "URL"));
                case "Top10AppsUsed": return JsonConvert.SerializeObject(top(of("app", false), r => r.Name, "AppName"));
                case "Top10AppsBlocked": return JsonConvert.SerializeObject(top(of("app", true), r => r.Name, "AppName"));
                case "Top10Calls": return JsonConvert.SerializeObject(top(of("call", false), r => r.Name, "Number"));
                case "Top10Blocked": return JsonConvert.SerializeObject(top(of("call", true), r => r.Name, "Number"));
                case "Top10SMS": return JsonConvert.SerializeObject(top(of("sms", false), r => r.Name, "Number"));
                case "Top10KeywordsBlocked": return JsonConvert.SerializeObject(top(of("keyword", true), r => r.Name, "keyword"));
                case "Top10CategoriesBlocked": return JsonConvert.SerializeObject(top(of("category", true), r => r.Name, "Category"));
                case "Top10SettingsBlocked":
                    return JsonConvert.SerializeObject(top(blocked.Where(r => SettingOf(user, r.Device) != null).ToList(), r => SettingOf(user, r.Device).FriendlyName, "SettingName"));
                case "Top10DevicesBlocked":
                    List<Dictionary<string, string>> devices = top(blocked, r => r.Device, "Device");
                    devices.ForEach(d => d["FriendlyName"] = user.Devices.Where(x => x.ComputerID == d["Device"]).Select(x => x.FriendlyName).FirstOrDefault() ?? "");
                    return JsonConvert.SerializeObject(devices);
                case "Totals":
                    return JsonConvert.SerializeObject(new { WebUsageTotal = of("site", false).Count.ToString(), WebBlockingTotal = of("site", true).Count.ToString(),
                        AppUsageTotal = of("app", false).Count.ToString(), AppBlockingTotal = of("app", true).Count.ToString(), CallTotal = of("call", false).Count.ToString(),
                        CallBlockingTotal = of("call", true).Count.ToString(), SMSTotal = of("sms", false).Count.ToString() });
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
        // (copied from Settingidtocopy, the user's own or a language default, else empty settings)
        // that becomes the computer's, under its Friendlyname.
        static Setting MakeDefault(User user, NameValueCollection q)
        {
            bool createNew = string.Equals(q["Createnew"], "True", StringComparison.OrdinalIgnoreCase);
            Setting setting = createNew ? null : SettingOf(user, q["Devicename"]) ?? db.Settings.FirstOrDefault(s => s.UserID == user.UserID);
            if (setting == null)
            {
                Setting source = db.Settings.FirstOrDefault(s => (s.UserID == user.UserID || s.UserID == 0) && s.SettingID.ToString() == q["Settingidtocopy"]);
                setting = NewSetting(user.UserID, ++db.LastSettingID, source, string.IsNullOrEmpty(q["Newname"]) ? "Default" : q["Newname"], q["Newdesc"], q["LanguageCode"]);
                db.Settings.Add(setting);
            }
            Device device = AddDevice(user, q["Devicename"]);
            if (device != null)
            {
                device.SettingID = setting.SettingID;
                device.FriendlyName = string.IsNullOrEmpty(q["Friendlyname"]) ? device.FriendlyName : q["Friendlyname"];
            }
            return setting;
        }

        // A settings record with its file in S3: a copy of the source's file, else empty settings.
        static Setting NewSetting(int userID, int settingID, Setting source, string name, string description, string language)
        {
            Setting setting = new Setting { UserID = userID, SettingID = settingID, FriendlyName = name ?? "", Description = description ?? "",
                XmlFileName = "settings/" + userID + "/" + settingID + ".xml" };
            setting.Language = languages.Any(l => l[1] == language) ? language : source != null ? source.Language : "English";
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
