using System;
using System.IO;
using System.Net;
using System.Web.Script.Serialization;
using Amazon.S3;
using Amazon.S3.Transfer;
using BeldaZo.Common;
using BeldaZo.Views.Admin;
using GalaSoft.MvvmLight.Command;
using LorroRen.Common;
using LorroRen.Model;

namespace BeldaZo.ViewModel.Admin
{
    /// <summary>
    /// DataContext of SettingsMain, the screen that opens on the profile CommonSettings.settingsId.
    /// It loads that profile into CommonSettings.m_settGUI before the tab pages read it; Save hands
    /// the edited lockData back to the profile's S3 object, as the device client's UpdateSetting
    /// does, so the device that fetches its settings gets the edits.
    /// </summary>
    public class SettingsMainViewModel
    {
        public RelayCommand<object> Save { get; set; }

        public SettingsMainViewModel()
        {
            new WhiteListViewModel().LoadBeldaZoData();
            Save = new RelayCommand<object>(OnSave);
        }

        private void OnSave(object obj)
        {
            bool saved = false;
            try
            {
                SettingsForGUI sett = CommonSettings.m_settGUI;
                int userId = CommonSettings.userInfo.userID;
                string reply = Get(CommonSettings.SettingsBaseURI + "GetSettingsObject?appname=" + CommonSettings.ApplicationName + "&apikey=" + CommonSettings.ApiKey + "&userid=" + userId + "&settingid=" + sett.SettingID);
                SettingsForDB stored = reply.Contains("UserID") ? new JavaScriptSerializer().Deserialize<SettingsForDB>(reply) : null;
                if (stored != null && !string.IsNullOrEmpty(stored.XmlFileName))
                {
                    S3Credentials s3 = CommonSettings.LoadS3Details();
                    AmazonS3Client client = new AmazonS3Client(s3.accessKey, s3.secretKey, new AmazonS3Config { ServiceURL = s3.serviceURL });
                    new TransferUtility(client).Upload(new MemoryStream(sett.LockDataAsStream()), s3.bucketName, stored.XmlFileName);
                    saved = true;
                    if (stored.FriendlyName != sett.FriendlyName || stored.Description != sett.Description)
                    {
                        saved = Get(CommonSettings.SettingsBaseURI + "UpdateSetting?Appname=" + CommonSettings.ApplicationName + "&Apikey=" + CommonSettings.ApiKey + "&Userid=" + userId + "&Settingid=" + sett.SettingID
                            + "&Friendlyname=" + Uri.EscapeDataString(sett.FriendlyName ?? "") + "&Description=" + Uri.EscapeDataString(sett.Description ?? "")) == "Success";
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSaveInSettingsMainViewModel");
            }
            new MessageWindow(saved ? LorroRen.Resources.Saved : LorroRen.Resources.Failed_to_Save).ShowDialog();
        }

        private static string Get(string url)
        {
            return new StreamReader(WebRequest.Create(url).GetResponse().GetResponseStream()).ReadToEnd();
        }
    }
}
