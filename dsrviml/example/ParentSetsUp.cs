// README example for 001: does on this computer what the admin app (003, which needs WPF) does for
// a parent, against the cloud API stand-in. It signs the parent up, signs in, puts one program on
// this computer's programs list in the cloud settings (and, with SCHEDULE, one schedule: day, start
// and stop), keeps the user in BeldaZo.ini and tells a running blocker through the message file.
// Run with Mono's csharp (see README):
//   EMAIL=... PASSWORD=... PROGRAM=sleep.exe [SCHEDULE="Every Day,8:00,17:00"] csharp -r:... dsrviml/example/ParentSetsUp.cs
using System.IO;
using System.Net;
using BeldaZoTree;
using libqclient;

string api = "http://127.0.0.1:5080/";
string email = Environment.GetEnvironmentVariable("EMAIL");
string password = Environment.GetEnvironmentVariable("PASSWORD");
string program = Environment.GetEnvironmentVariable("PROGRAM");
GlobalObjects.GlobalAPIURL = api;
new WebClient().DownloadString(api + "IMLAdvancedUserSettings/AddNewUser?Username=" + Uri.EscapeDataString(email) + "&Password=" + Uri.EscapeDataString(password));
if (!GlobalSettings.AuthInfo.LoadCFromRegistry() || !GlobalSettings.AuthInfo.IsValid()) GlobalSettings.AuthInfo.CreateAsNew();
var wrapper = new APIWrapper();
BeldaZoUserInfo user = null;
wrapper.LoginUser(email, password, GlobalSettings.AuthInfo.ComputerID, GlobalObjects.APIKey, ref user);
SettingsForGUI sett = null;
wrapper.GetDefaultSettingsEx(user.UserID, false, 0, GlobalSettings.AuthInfo.ComputerID, "", "", GlobalObjects.APIKey, ref sett);
var programs = new Category { CategoryID = sett.lockData.GetNextID(sett.lockData.Programs), Checked = true };
programs.Description.Add(new Descriptionitem(1, "Programs"));
programs.Sites.Add(new Site { SiteID = 1, Checked = true });
programs.Sites[0].Description.Add(new Descriptionitem(1, program));
sett.lockData.Programs.Add(programs);
string[] schedule = (Environment.GetEnvironmentVariable("SCHEDULE") ?? "").Split(',');
if (schedule.Length == 3) sett.lockData.Schedules.Add(new ScheduleItem(schedule[0], schedule[1], schedule[2]));
Console.WriteLine("Settings saved: " + wrapper.UpdateSetting(user.UserID, sett.SettingID, sett.LockDataAsStream(), sett.FriendlyName, sett.Description, GlobalObjects.APIKey));
GlobalSettings.AuthInfo.UserID = user.UserID;
GlobalSettings.AuthInfo.Email = user.Email;
GlobalSettings.AuthInfo.SaveUIDToRegistry();
File.WriteAllText(GlobalSettings.GetMessageFilePath(), "userfirsttime");
Console.WriteLine("This computer now belongs to user " + user.UserID + " (" + user.Email + ")");
