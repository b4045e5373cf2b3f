/*
 * Holds the editable state of one device and sends its changes to the settings service. The
 * constructor loads the user's settings list, then copies the shared CommonSettings.m_objDevice
 * into bindable properties. Picking a photo does not upload anything: it only records the local
 * path in PhotoField, builds a new S3 key in m_Imagename and sets m_bUpdate. UpdateDeviceSettings
 * then uploads the pending photo to S3 if there is one, calls the UpdateDevice endpoint with the
 * device id, name, chosen setting and photo URL, and on a "Success" reply navigates m_main back to
 * the devices page. The network and file steps log exceptions through ErrorAnalytics and do not
 * rethrow.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using BeldaZo.Views.Admin;

namespace BeldaZo.ViewModel.Admin
{
    public class EditViewModel : INotifyPropertyChanged
    {
        public string m_Device;
        public string m_DeviceId;
        private string _Active;
        private string _Platform;
        private string _DeviceId;
        /// <summary>
        /// Must be set by whoever creates this view model; UpdateDeviceSettings navigates its
        /// maincontainer to a new Devices page after a successful update.
        /// </summary>
        public BELDAZO.MainWindow m_main;
        private List<SettingsData> _lstSettings;
        private string _Name;
        private SettingsData _SettingsItem;
        private string _Created;
        private string _PhotoField;
        /// <summary>
        /// True from the moment a photo is picked until UpdateImage starts; UpdateDeviceSettings
        /// uploads only while it is true, so one pick leads to at most one upload attempt.
        /// </summary>
        public bool m_bUpdate;
        public string Active
        {
            get { return _Active; }
            set
            {
                _Active = value;
                OnPropertyChanged("Active");
            }
        }
        public string Platform
        {
            get { return _Platform; }
            set
            {
                _Platform = value;
                OnPropertyChanged("Platform");
            }
        }
        public string DeviceId
        {
            get { return _DeviceId; }
            set
            {
                _DeviceId = value;
                OnPropertyChanged("DeviceId");
            }
        }
        public List<SettingsData> SettingsList
        {
            get { return _lstSettings; }
            set
            {
                _lstSettings = value;
                OnPropertyChanged("SettingsList");
            }
        }
        public SettingsData SettingsItem
        {
            get { return _SettingsItem; }
            set
            {
                _SettingsItem = value;
                OnPropertyChanged("SettingsItem");
            }
        }
        public string Created
        {
            get { return _Created; }
            set
            {
                _Created = value;
                OnPropertyChanged("Created");
            }
        }
        public string Name
        {
            get { return _Name; }
            set
            {
                _Name = value;
                OnPropertyChanged("Name");
            }
        }

        public string PhotoField
        {
            get { return _PhotoField; }
            set
            {
                _PhotoField = value;
                OnPropertyChanged("PhotoField");
            }
        }
        public RelayCommand<object> UpdateDevice { get; set; }
        public RelayCommand<object> DownloadSettings { get; set; }
        public RelayCommand<object> UpdatePhoto { get; set; }
        /// <summary>
        /// Replaced in the constructor by the shared CommonSettings.m_objDevice, so its IDField and
        /// PhotoField are what UpdateDeviceSettings sends.
        /// </summary>
        public Device m_objDevice = new Device();
        /// <summary>
        /// S3 key for the next upload, built in OnUpdatePhoto; while it is empty,
        /// UpdateDeviceSettings keeps the device's current photo URL.
        /// </summary>
        public string m_Imagename = string.Empty;

        public EditViewModel()
        {
            try
            {
                // Runs a blocking web request before any device field is filled in.
                LoadSettingsList();
                m_objDevice = CommonSettings.m_objDevice;
                Active = m_objDevice.IsActiveField;
                Platform = m_objDevice.DeviceTypeField;
                DeviceId = m_objDevice.ComputerIDField;
                Created = m_objDevice.CreatedOnField;
                Name = m_objDevice.ComputerNameField;
                // The commands are created after the device fields, so an exception in any earlier
                // step leaves all three commands null.
                UpdateDevice = new RelayCommand<object>(OnUpdateDevice);
                DownloadSettings = new RelayCommand<object>(OnDownloadSettings);
                UpdatePhoto = new RelayCommand<object>(OnUpdatePhoto);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "EditViewModel");
            }
        }

        private void OnUpdatePhoto(object obj)
        {
            try
            {
                // Import Image from File
                Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog();

                // Set filter for file extension and default file extension 
                dlg.DefaultExt = "*.jpg";
                dlg.Filter = "All Image Files |*.jpg;*.gif;*.bmp;*.jpeg;*.png|JPG Files |*.jpg|GIF Files |*.gif|JPEG Files |*.jpeg|PNG Files|*.png|BMP Files|*.bmp";
                // Display OpenFileDialog by calling ShowDialog method 
                bool? result = dlg.ShowDialog();
                // Get the selected file name
                if (result == true)
                {
                    // PhotoField takes the full local path; this is the file UpdateImage later
                    // reads, resizes and uploads.
                    string filename = dlg.FileName;
                    PhotoField = filename;
                    string sFilename = dlg.SafeFileName;
                    // Splits at the first dot: "cat.v2.png" gives the type ".v2.png" and the base
                    // "cat", so the key becomes "cat", the current tick count and ".v2.png"
                    // joined. A name with no dot makes IndexOf return -1 and Substring throw; the
                    // catch logs it, PhotoField already holds the new path and m_bUpdate keeps its
                    // earlier value.
                    var sIndex = sFilename.IndexOf('.');
                    var sLength = sFilename.Length;
                    string sFileType = sFilename.Substring(sIndex, sLength - sIndex);
                    sFilename = sFilename.Substring(0, sIndex);
                    // Adding the tick count gives each pick a different key, even when the same
                    // file is chosen again.
                    m_Imagename = sFilename + DateTime.Now.Ticks + sFileType;
                    m_bUpdate = true;
                }
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnUpdatePhotoInEditViewModel");
            }
        }

        /// <summary>
        /// filename is the S3 key and impath the local file. Returns true only after the upload
        /// call completes without exception; returns false when no new photo is pending or when any
        /// step throws.
        /// </summary>
        private bool UpdateImage(string filename, string impath)
        {
            try
            {
                if (m_bUpdate)
                {
                    // Cleared before any work, so a failed upload is not attempted again by the
                    // next update until a photo is picked again.
                    m_bUpdate = false;
                    Image displayimage = Image.FromFile(impath);
                    ImageConverter converter = new ImageConverter();
                    byte[] byteArray = (byte[])converter.ConvertTo(displayimage, typeof(byte[]));

                    Image image = new Bitmap(impath);
                    ImageTools.ImageResize resize = new ImageTools.ImageResize();
                    // Scales the image into a fixed 300 by 300 bitmap through
                    // ImageTools.ImageResize with a "White" argument, then encodes it as JPEG
                    // whatever the source format was.
                    Bitmap smallImage = resize.FixedSize((Bitmap)image, Convert.ToInt32(300), Convert.ToInt32(300), "White");
                    MemoryStream ms = new MemoryStream();
                    smallImage.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);
                    byte[] bytes = ms.GetBuffer();

                    // Credentials and the service URL are fetched from CommonSettings on every
                    // call; the upload goes to s3cred.photoBucketName.
                    var s3cred = CommonSettings.LoadS3Details();
                    Amazon.S3.AmazonS3Config S3Config = new Amazon.S3.AmazonS3Config
                    {
                        ServiceURL = s3cred.serviceURL
                    };
                    Amazon.S3.IAmazonS3 S3Client = new Amazon.S3.AmazonS3Client(s3cred.accessKey, s3cred.secretKey, S3Config);
                    var fileTransferUtility = new Amazon.S3.Transfer.TransferUtility(S3Client);
                    MemoryStream newStream = new MemoryStream();
                    newStream.Write(bytes, 0, bytes.Length);
                    // Rewound to the start, because Write leaves the position at the end and the
                    // upload reads from the current position.
                    newStream.Position = 0;
                    var fileTransferUtilityRequest = new Amazon.S3.Transfer.TransferUtilityUploadRequest
                    {
                        BucketName = s3cred.photoBucketName,
                        Key = filename,
                        InputStream = newStream
                    };
                    fileTransferUtility.Upload(fileTransferUtilityRequest);
                    return true;
                }
                else
                    return false;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "UpdateImageInEditViewModel");
                return false;
            }
        }

        private void OnDownloadSettings(object obj)
        {

        }
        private void OnUpdateDevice(object obj)
        {
            try
            {
                UpdateDeviceSettings();
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "UpdateDeviceSettingsInEditViewModel");
            }
        }
        /// <summary>
        /// Checks, uploads, then calls the service, in that order: nothing is sent unless a setting
        /// is selected, and a failed photo upload returns before the device record is changed.
        /// </summary>
        public void UpdateDeviceSettings()
        {
            try
            {
                // IDField goes through Convert.ToInt32, so a null value becomes 0 and non-numeric
                // text throws into the catch below.
                int id = Convert.ToInt32(m_objDevice.IDField);
                if (SettingsItem == null)
                {
                    MessageWindow window = new MessageWindow(LorroRen.Resources.Please_select_existing_setting);
                    window.ShowDialog();
                    return;
                }
                if (!string.IsNullOrEmpty(PhotoField) && m_bUpdate)
                {
                    if (!UpdateImage(m_Imagename, PhotoField))
                    {
                        MessageWindow window = new MessageWindow(LorroRen.Resources.Image_Cannot_be_Uploaded_Pleas);
                        window.ShowDialog();
                        return;
                    }
                }
                int SettingsId = SettingsItem.ID;
                // Uri.EscapeDataString throws on null, so a null name is turned into an empty
                // string first.
                if (string.IsNullOrEmpty(Name))
                {
                    Name = "";
                }
                // Without a newly picked photo the device keeps the one it has.
                string imageUrl = string.IsNullOrEmpty(m_Imagename) ? m_objDevice.PhotoField : "https://device-images.example/" + m_Imagename;
                // GET query for the UpdateDevice endpoint carrying the device id, the name, the
                // selected setting's ID and the photo URL.
                string url = CommonSettings.SettingsBaseURI +
                            "UpdateDevice" +
                            "?appname=" + CommonSettings.ApplicationName +
                            "&apikey=" + CommonSettings.ApiKey +
                            "&Deviceid=" + id +
                            "&Devicename=" + Uri.EscapeDataString(Name) +
                            "&Settingid=" + SettingsId +
                            "&Photourl=" + imageUrl;
                WebRequest request = WebRequest.Create(url);
                WebResponse response = request.GetResponse();
                Stream stream = response.GetResponseStream();
                StreamReader reader = new StreamReader(stream);
                string reply = reader.ReadToEnd();
                // The whole reply body must equal "Success"; any other text, including an empty
                // body, shows the failure message and stays on this page.
                if (reply == "Success")
                {
                    MessageWindow window = new MessageWindow(LorroRen.Resources.Updated_Successfully);
                    window.ShowDialog();
                    // Needs m_main to be set; if it is null the navigation throws after the
                    // success message has already been shown, and the catch below logs it.
                    BELDAZO.Views.Admin.Devices devicesPage = new BELDAZO.Views.Admin.Devices(m_main);
                    m_main.maincontainer.Navigate(devicesPage);
                }
                else
                {
                    MessageWindow window = new MessageWindow(LorroRen.Resources.Updation_Failed);
                    window.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "UpdateDeviceSettingsInEditViewModel");
            }
        }
        /// <summary>
        /// Downloads the image at uri into an Assets folder under the current directory and points
        /// PhotoField at that local copy. The file name joins the device's ComputerIDField, the
        /// tick count and ".png", so each call writes a new file; a failed download is logged and
        /// leaves PhotoField unchanged.
        /// </summary>
        public void SetPhotoFrame(string uri)
        {
            try
            {
                string url = uri;

                string path = Directory.GetCurrentDirectory();
                path = path + "//Assets//" + CommonSettings.m_objDevice.ComputerIDField + DateTime.Now.Ticks + ".png";
                WebClient myWebClient = new WebClient();
                myWebClient.DownloadFile(new Uri(url), path);
                Platform = CommonSettings.m_objDevice.DeviceTypeField;
                PhotoField = path;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "SetPhotoFrameInEditViewModel");
            }
        }
        /// <summary>
        /// Returns an empty string when the file at PhotoField passes, otherwise the resource
        /// message for the first failing check: empty file, too large, then a wrong extension when
        /// Type is "IMAGE" in any case. Other Type values skip the extension check. If anything
        /// throws, such as a null PhotoField or a missing file, it also returns an empty string.
        /// </summary>
        public string ValidateUploadedFile(string Type, double maxFileSize)

        {
            try
            {
                if (maxFileSize < 1)
                {
                    // A limit below 1 falls back to 1080000 bytes.
                    maxFileSize = 1080000;
                }
                FileInfo file = new FileInfo(PhotoField);

                string message = "";
                // Sizes are compared in kilobytes rounded to four places. With the default limit
                // the bound is 1080000 / 1024 = 1054.6875, so a 1,100,000-byte file (1074.21875)
                // is rejected, while a zero-byte file gets the select-a-file message.
                if (Math.Round(((double)file.Length / 1024), 4) == 0)
                {
                    message = LorroRen.Resources.Please_select_a_file;
                    return message;
                }
                else if (Math.Round(((double)file.Length / 1024), 4) > Math.Round(maxFileSize / 1024, 4))
                {
                    message = LorroRen.Resources.Cannot_upload_file_more_than_1;
                    return message;
                }

                string fileextension = PhotoField.ToUpper();
                // Takes everything after the last dot in the upper-cased full path. For example,
                // "C:\PICS\CAT.PNG" gives "PNG".
                string ext = fileextension.Substring(fileextension.LastIndexOf(".") + 1);

                // For images only GIF, JPEG, JPG and PNG pass.
                if (Type.ToUpper().Equals("IMAGE") && ext != "GIF" && ext != "JPEG" && ext != "JPG" && ext != "PNG")
                {
                    message = LorroRen.Resources.Please_select_only_JPEG_GIF_or;
                    return message;
                }

                return message;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "ValidateUploadedFileInEditViewModel");
                return string.Empty;
            }
        }
        /// <summary>
        /// Fetches the current user's settings from GetSettingsListComplete and keeps the ID,
        /// FriendlyName and Description of each. SettingsList is replaced with an empty list before
        /// the request, so a failed request leaves it empty.
        /// </summary>
        public void LoadSettingsList()
        {
            try
            {
                Dictionary<int, string> lstSettings = new Dictionary<int, string>();
                int userid = CommonSettings.userInfo.userID;
                string token = CommonSettings.Settingstocken;
                // The setter notifies here, before any item is added; List<T> raises no events for
                // the later Add calls.
                SettingsList = new List<SettingsData>();
                string url = CommonSettings.SettingsBaseURI + "GetSettingsListComplete" + "?AppName=" + CommonSettings.ApplicationName + "&apikey=" + CommonSettings.ApiKey + "&Userid=" + userid;
                WebRequest proxyGetRequest = WebRequest.Create(url);
                WebResponse proxyGetResponse = proxyGetRequest.GetResponse();
                Stream responseStream = proxyGetResponse.GetResponseStream();
                StreamReader reader = new StreamReader(responseStream);
                string data = reader.ReadToEnd();
                List<LorroRen.Model.SettingItemComplete> obj = new List<LorroRen.Model.SettingItemComplete>();
                // The body is parsed only if it contains "ID"; otherwise the list stays empty.
                if (data.Contains("ID"))
                {
                    JavaScriptSerializer serializer = new JavaScriptSerializer();
                    obj = serializer.Deserialize<List<LorroRen.Model.SettingItemComplete>>(data);
                }

                if (obj != null)
                {
                    foreach (var data1 in obj)
                    {
                        SettingsData sd = new SettingsData();
                        sd.ID = data1.ID;
                        sd.FriendlyName = data1.FriendlyName;
                        sd.Description = data1.Description;
                        SettingsList.Add(sd);
                    }
                }
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSettingsListInEditViewModel");
            }
        }

        /// <summary>
        /// Requests the current user's devices with an empty search string and Activefilter 0 and
        /// copies each record into this view model's properties. Each record overwrites the
        /// previous one, so afterwards they hold the last record's values; with no records they
        /// keep what they had.
        /// </summary>
        public void LoadDeviceGrid()
        {
            try
            {
                int userid = CommonSettings.userInfo.userID;
                string authtoken = CommonSettings.Settingstocken;
                string appname = CommonSettings.userInfo.username;
                int filter = 0;

                string url = CommonSettings.SettingsBaseURI +
                        "GetDevicesForUser" +
                        "?appname=" + CommonSettings.ApplicationName +
                        "&apikey=" + CommonSettings.ApiKey +
                        "&Userid=" + userid +
                        "&Username=" + appname +
                        "&Searchstr=" + "&Activefilter=" + filter;
                WebRequest request = WebRequest.Create(url);
                WebResponse response = request.GetResponse();
                Stream stream = response.GetResponseStream();
                StreamReader reader = new StreamReader(stream);
                string reply = reader.ReadToEnd();
                List<LorroRen.Model.DeviceRecord> deviceObj = new List<LorroRen.Model.DeviceRecord>();
                if (reply.Contains("ID"))
                {
                    JavaScriptSerializer serializer = new JavaScriptSerializer();
                    deviceObj = serializer.Deserialize<List<LorroRen.Model.DeviceRecord>>(reply);
                }
                for (int i = 0; i < deviceObj.Count; i++)
                {
                    // DeviceId receives the device's name here, while m_DeviceId gets the record's
                    // ID.
                    DeviceId = deviceObj[i].DeviceName;
                    Created = deviceObj[i].CreatedOn;
                    Platform = deviceObj[i].DeviceType;
                    Active = deviceObj[i].IsActive;
                    PhotoField = deviceObj[i].Photo;
                    m_DeviceId = deviceObj[i].ID;
                }
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDeviceGridInEditViewModel");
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
            // Returns false without notifying when the values are equal by object.Equals; the
            // properties of this class set their fields directly and notify on every assignment,
            // equal or not.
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
