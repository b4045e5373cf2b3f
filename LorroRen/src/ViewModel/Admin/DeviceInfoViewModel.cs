/*
 * A display model for the current device. The constructor copies string fields from
 * CommonSettings.m_objDevice into bindable properties, each of which raises PropertyChanged on
 * set. It then hands the device's photo URL to SetPhotoFrame, which downloads the image into an
 * Assets folder under the working directory and points PhotoField at that local file. Errors are
 * logged through ErrorAnalytics rather than thrown to the caller.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Runtime.CompilerServices;
using BeldaZo.Common;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Admin
{
    public class DeviceInfoViewModel : INotifyPropertyChanged

    {
        #region Variables
        private string _Active;
        private string _Platform;
        private string _SettingName;
        private string _DeviceId;
        private string _CreatedOn;
        private string _DeviceName;
        private string _PhotoField;
        private string _DeviceType;
        #endregion
        #region Public Properties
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

        public string SettingName
        {
            get { return _SettingName; }
            set
            {
                _SettingName = value;
                OnPropertyChanged("SettingName");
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

        public string CreatedOn
        {
            get { return _CreatedOn; }
            set
            {
                _CreatedOn = value;
                OnPropertyChanged("CreatedOn");
            }
        }

        public string DeviceName
        {
            get { return _DeviceName; }
            set
            {
                _DeviceName = value;
                OnPropertyChanged("DeviceName");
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

        public string DeviceType
        {
            get { return _DeviceType; }
            set
            {
                _DeviceType = value;
                OnPropertyChanged("DeviceType");
            }
        }
        #endregion
        #region Constructors
        /// <summary>
        /// The text properties are assigned before the download, so they are filled even if the
        /// photo fails. If m_objDevice is null, the first line throws and every property is left
        /// unset.
        /// </summary>
        public DeviceInfoViewModel()
        {
            try
            {


                DeviceName = CommonSettings.m_objDevice.ComputerNameField;
                DeviceId = CommonSettings.m_objDevice.ComputerIDField;
                SettingName = CommonSettings.m_objDevice.SettingsNameField;
                Active = CommonSettings.m_objDevice.IsActiveField;
                CreatedOn = CommonSettings.m_objDevice.CreatedOnField;
                // Platform is filled from DeviceTypeField, and SetPhotoFrame assigns it again from
                // the same source.
                Platform = CommonSettings.m_objDevice.DeviceTypeField;
                string photo = CommonSettings.m_objDevice.PhotoField;
                SetPhotoFrame(photo);
            }
            catch (Exception ex)
            {

                ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceInfoViewModel");
            }

        }
        #endregion
        #region Public Methods
        /// <summary>
        /// Each call writes a new file, because the name is ComputerIDField followed by the current
        /// tick count and ".png". For example, ID "PC7" at tick 123 gives "PC7123.png". A null or
        /// relative uri makes new Uri throw, and any download error is caught and logged, leaving
        /// PhotoField as it was.
        /// </summary>
        public void SetPhotoFrame(string uri)
        {
            try
            {
                var url = uri;
                var currentpath = Directory.GetCurrentDirectory();
                // The path is built by string concatenation from the process's current directory,
                // so it changes if that directory changes.
                currentpath = currentpath + "//Assets//" + CommonSettings.m_objDevice.ComputerIDField + DateTime.Now.Ticks + ".png";
                var webclient = new WebClient();
                webclient.DownloadFile(new Uri(url), currentpath);
                Platform = CommonSettings.m_objDevice.DeviceTypeField;
                // PhotoField is assigned only after DownloadFile returns, so bindings see the
                // local path only once the file has been written.
                PhotoField = currentpath;
            }
            catch (Exception ex)
            {

                ErrorAnalytics.ErrorLogAnalytics(ex, "SetPhotoFrameInDeviceInfoViewModel");
            }
        }
        #endregion 
        #region Property Changed Implementation
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Does nothing when no handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Raises PropertyChanged and returns true only when the value differs by Equals.
        /// CallerMemberName supplies the name, which the properties above do not use because they
        /// write their fields directly.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value,
            [CallerMemberName] string propertyName = null)
        {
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
