/*
 * Edits the general fields of the shared settings object in CommonSettings.m_settGUI: its friendly
 * name, description and the lock flag in lockData. Each property setter writes straight through to
 * that object, so edits take effect there at once with no separate save step. The Reset command
 * finds the setting's language, fetches the matching default settings record from the settings
 * service, downloads that record's XML from S3 with credentials from the same service, parses it
 * into new lock data and reloads the name and description.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using Amazon.S3;
using Amazon.S3.Model;
using Amazon.S3.Transfer;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Views.Admin;
using BeldaZoTree;
using LorroRen.Common;
using LorroRen.Model;

namespace BeldaZo.ViewModel.Admin
{
    public class GeneralAccountViewModel : INotifyPropertyChanged
    {
        private string _name;
        private string _description;
        private bool _LockChecked;

        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
                // Every assignment, including the ones made by LoadDetails, is copied into the
                // shared m_settGUI.
                CommonSettings.m_settGUI.FriendlyName = Name;
                OnPropertyChanged("Name");
            }
        }

        public string Description
        {
            get
            {
                return _description;
            }

            set
            {
                _description = value;
                CommonSettings.m_settGUI.Description = Description;
                OnPropertyChanged("Description");
            }
        }

        public bool LockChecked
        {
            get
            {
                return _LockChecked;
            }

            set
            {
                _LockChecked = value;
                // Throws if m_settGUI.lockData is null.
                CommonSettings.m_settGUI.lockData.IsBeldaZoEnabled = _LockChecked;
                OnPropertyChanged("LockChecked");
            }
        }
        public RelayCommand<object> Reset { get; set; }

        /// <summary>
        /// Exceptions here are logged and swallowed. Reset is created first, so it is set even when
        /// a later line fails.
        /// </summary>
        public GeneralAccountViewModel()
        {
            try
            {
                Reset = new RelayCommand<object>(OnReset);
                // Copies the current flag in; the setter then writes the same value back to
                // lockData.
                LockChecked = CommonSettings.m_settGUI.lockData.IsBeldaZoEnabled;
                LoadDetails();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "GeneralAccountViewModel");
            }
        }
        /// <summary>
        /// Exceptions here are dropped without logging. Only Name and Description are reloaded;
        /// LockChecked keeps its value.
        /// </summary>
        private void LoadDetails()
        {
            try
            {
                Name = CommonSettings.m_settGUI.FriendlyName;
                Description = CommonSettings.m_settGUI.Description;
            }
            catch (Exception ex)
            { }
        }

        /// <summary>
        /// Asks the settings service for Amazon credentials. When the reply lacks "serviceURL" or
        /// the call fails, it returns a newly constructed S3Credentials whose fields were never
        /// filled from the service.
        /// </summary>
        private S3Credentials LoadS3Details()
        {
            S3Credentials s3Obj = new S3Credentials();
            try
            {
                string uri = CommonSettings.SettingsBaseURI;
                string method = "GetAmazonCredentials";
                WebRequest request = HttpWebRequest.Create(uri + method + "?Apikey=" + CommonSettings.Apikey + "&Appname=BeldaZoWindows");
                WebResponse response = request.GetResponse();
                Stream str = response.GetResponseStream();
                StreamReader sr = new StreamReader(str);
                string ress = sr.ReadToEnd();
                if (ress.Contains("serviceURL"))
                {
                    JavaScriptSerializer serializer = new JavaScriptSerializer();
                    s3Obj = serializer.Deserialize<S3Credentials>(ress);
                }
                return s3Obj;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadS3DetailsInGeneralAccountViewModel");
                return s3Obj;
            }
        }

        /// <summary>
        /// Maps the reply text, compared exactly and case-sensitively, to a language number; for
        /// example "French" gives 13. Unknown text, an empty reply or any exception gives 1, the
        /// same as "English".
        /// </summary>
        public int LanguageNameGet(int SettingId)
        {
            try
            {
                string url = CommonSettings.AdvancedBaseUrl +
                  "GetSettingsLanguage" +
                  "?Apikey=" + CommonSettings.Apikey +
                  "&Appname=" + CommonSettings.ApplicationName +
                  "&SettingsId=" + SettingId;
                WebRequest proxyGetRequest = WebRequest.Create(url);
                WebResponse proxyGetResponse = proxyGetRequest.GetResponse();
                Stream responseStream = proxyGetResponse.GetResponseStream();
                StreamReader reader = new StreamReader(responseStream);
                string langName = reader.ReadToEnd();
                if (langName == "English")
                    return 1;
                else if (langName == "Hindi")
                    return 2;
                else if (langName == "Korean")
                    return 3;
                else if (langName == "Japanese")
                    return 4;
                else if (langName == "Russian")
                    return 5;
                else if (langName == "Arabic")
                    return 6;
                else if (langName == "Spanish")
                    return 7;
                else if (langName == "Italian")
                    return 8;
                else if (langName == "Bengali")
                    return 9;
                else if (langName == "Portuguese")
                    return 10;
                else if (langName == "Turkish")
                    return 11;
                else if (langName == "French")
                    return 13;
                else if (langName == "Chinese")
                    return 14;
                else if (langName == "German")
                    return 15;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LanguageNameGetInGeneralAccountViewModel");
            }
            return 1;
        }
        private void OnReset(object obj)
        {
            try
            {
                // The language number is then sent as settingid with userid 0, so a setting whose
                // language is "German" requests settingid 15.
                int LanguageId = LanguageNameGet(CommonSettings.settingsId);
                string url = CommonSettings.SettingsBaseURI +
                                "GetSettingsObject" +
                                "?appname=" + CommonSettings.ApplicationName +
                                "&apikey=" + CommonSettings.Apikey +
                                "&userid=" + 0 +
                                "&settingid=" + LanguageId;
                WebRequest mytestrequest = WebRequest.Create(url);
                WebResponse myrresponse = mytestrequest.GetResponse();
                Stream stream3 = myrresponse.GetResponseStream();
                StreamReader readdata2 = new StreamReader(stream3);
                string readoutput2 = readdata2.ReadToEnd();

                SettingsForDB savedSettings = new SettingsForDB();
                var s3cred = LoadS3Details();
                AmazonS3Config S3Config = new AmazonS3Config
                {
                    ServiceURL = s3cred.serviceURL
                };
                // The client is built before the reply is checked, so the credentials request runs
                // even when the reset stops with "Failed".
                IAmazonS3 S3Client = new AmazonS3Client(s3cred.accessKey, s3cred.secretKey, S3Config);
                if (readoutput2.Contains("UserID"))
                {
                    JavaScriptSerializer serializer = new JavaScriptSerializer();
                    savedSettings = serializer.Deserialize<SettingsForDB>(readoutput2);
                }
                // Continues only with a record whose SettingID is positive; a reply without
                // "UserID" is never parsed and keeps the newly constructed SettingsForDB.
                if (savedSettings != null && savedSettings.SettingID > 0)
                {
                    var fileTransferUtility = new TransferUtility(S3Client);
                    GetObjectRequest request = new GetObjectRequest();
                    request.BucketName = s3cred.bucketName;
                    request.Key = savedSettings.XmlFileName;
                    // Reads the XML named by XmlFileName from s3cred.bucketName, a different
                    // bucket field from the photoBucketName that device photos go to.
                    GetObjectResponse response = S3Client.GetObject(request);
                    if (response != null)
                    {
                        MemoryStream msFile = new MemoryStream();
                        response.ResponseStream.CopyTo(msFile);
                        byte[] bArr = msFile.ToArray();
                        // Replaces the current lock data only when parsing succeeds.
                        BeldaZoData parsedLockData = LockDataFromStream(bArr);
                        if (parsedLockData == null)
                        {
                            MessageWindow failWindow = new MessageWindow("Failed");
                            failWindow.ShowDialog();
                            return;
                        }
                        CommonSettings.m_settGUI.lockData = parsedLockData;
                    }

                    // LockChecked is reassigned neither here nor in LoadDetails, so it keeps its
                    // earlier value after the new lock data is in place.
                    LoadDetails();
                    MessageWindow window = new MessageWindow(LorroRen.Resources.Reset_to_default_settings);
                    window.ShowDialog();
                }
                else
                {
                    MessageWindow window = new MessageWindow("Failed");
                    window.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnResetInGeneralAccountViewModel");
            }
        }
        /// <summary>
        /// Wraps BeldaZoData.LoadFromXMLData; any parse exception is logged and turned into null,
        /// which OnReset treats as failure.
        /// </summary>
        private BeldaZoData LockDataFromStream(byte[] lockdataStream)
        {
            try
            {
                return BeldaZoData.LoadFromXMLData(ref lockdataStream);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LockDataFromStreamInGeneralAccountViewModel");
                return null;
            }
        }

        //implementing property change notification
        #region INotifyPropertyChanged implementation

        /// <summary>
        /// Occurs when a property is changed.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises the property changed notification.
        /// </summary>
        /// <param name="propertyName">The name of the property that has changed.</param>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Sets the property.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="storage">The storage.</param>
        /// <param name="value">The value.</param>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns></returns>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            // Returns false without notifying when the values are equal by object.Equals;
            // CallerMemberName fills propertyName with the calling member's name, but the
            // properties here assign their fields directly and notify on every set.
            if (Equals(storage, value))
            {
                return false;
            }

            storage = value;
            OnPropertyChanged(propertyName);

            return true;
        }
        #endregion
    }
}
