/*
 * Fetches one summary of usage counters for the signed-in user and exposes each counter as a
 * string for display: URLs visited and blocked, categories and apps blocked, call and SMS logs,
 * and a geolocation count. The constructor loads it once and synchronously, and nothing in the
 * class reloads it. When the response lacks the expected field, every counter shows "0".
 */
using System;
using System.Linq;
using System.Net;
using System.IO;
using System.Windows.Controls;
using System.Windows;
using System.Web.Script.Serialization;
using BeldaZo.Model;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using GalaSoft.MvvmLight.Command;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Report
{
    public class AdminFreeHistoryViewModel : INotifyPropertyChanged
    {

        #region ctor


        public AdminFreeHistoryViewModel()
        {
            try
            {

                // Blocks the constructor until the request completes. On failure the error is
                // logged and the properties stay null.
                LoadFreeHistory();              
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "AdminFreeHistoryViewModel");
            }
        }


        #endregion ctor



        #region public Properties

        private string _URLVisited;

        public string URLVisited
        {
            get { return _URLVisited; }
            set
            {
                _URLVisited = value;
                OnPropertyChanged("URLVisited");
            }
        }

        private string _CatBlocked;
        public string CatBLocked
        {
            get { return _CatBlocked; }
            set
            {
                _CatBlocked = value;
                // The change notice spells the property name exactly as declared, with the capital
                // L, and bindings must use the same spelling.
                OnPropertyChanged("CatBLocked");
            }
        }

        private string _URLBlocked;
        public string URLBLocked
        {
            get { return _URLBlocked; }
            set
            {
                _URLBlocked = value;
                OnPropertyChanged("URLBLocked");
            }
        }

        private string _AppsBlocked;
        public string AppsBLocked
        {
            get { return _AppsBlocked; }
            set
            {
                _AppsBlocked = value;
                OnPropertyChanged("AppsBLocked");
            }
        }

        private string _CallLog;
        public string CallLog
        {
            get { return _CallLog; }
            set
            {
                _CallLog = value;
                OnPropertyChanged("CallLog");
            }
        }

        private string _SMSLog;
        public string SMSLog
        {
            get { return _SMSLog; }
            set
            {
                _SMSLog = value;
                OnPropertyChanged("SMSLog");
            }
        }

        private string _GeoCount;
        public string GeoCount
        {
            get { return _GeoCount; }
            set
            {
                _GeoCount = value;
                OnPropertyChanged("GeoCount");
            }
        }

        #endregion public Properties



        #region INotifyPropertyChanged implementation
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }

        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        #endregion

        private void LoadFreeHistory()
        {
            try
            {
                // The user ID comes from shared CommonSettings, and the whole response body is
                // read synchronously into a string.
                string devicedetails = new StreamReader(WebRequest.Create(BeldaZo.Common.CommonSettings.SettingsBaseURI + "FetchFreehistory" + "?Apikey="
                    + BeldaZo.Common.CommonSettings.ApiKey + "&Appname=" + BeldaZo.Common.CommonSettings.ApplicationName + "&Userid=" + BeldaZo.Common.CommonSettings.userInfo.userID).GetResponse().GetResponseStream()).ReadToEnd();
                // Whether the text contains "UrlVisited" decides between deserializing and the
                // all-zero fallback. A response that contains it but fails to parse throws, and
                // the catch leaves the earlier values in place.
                if (devicedetails.Contains("UrlVisited"))
                {

                    JavaScriptSerializer js = new JavaScriptSerializer();
                    FreeHistory l2 = new FreeHistory();
                    // The freshly created instance is replaced by the Deserialize result. A null
                    // result makes the next line throw into the catch.
                    l2 = js.Deserialize<FreeHistory>(devicedetails);


                    // The int counters are converted to strings in the current culture, and
                    // GeoLocation feeds GeoCount. DateModified and UserID are not copied.
                    URLVisited = l2.UrlVisited.ToString();
                    URLBLocked = l2.UrlBlocked.ToString();
                    CatBLocked = l2.CategoryBlocked.ToString();
                    AppsBLocked = l2.AppsBlocked.ToString();
                    CallLog = l2.CallLog.ToString();
                    SMSLog = l2.SMSLog.ToString();
                    GeoCount = l2.GeoLocation.ToString();
                }
                else
                {
                    URLVisited = "0";
                    URLBLocked = "0";
                    CatBLocked = "0";
                    AppsBLocked = "0";
                    CallLog = "0";
                    SMSLog = "0";
                    GeoCount = "0";

                }

            }
            catch (Exception ex)
            { 
            ErrorAnalytics.ErrorLogAnalytics(ex, "LoadFreeHistoryInAdminFreeHistoryViewModel");
            }
        }
    }

    /// <summary>
    /// The shape of the FetchFreehistory JSON read by JavaScriptSerializer, which matches
    /// properties by name.
    /// </summary>
    public class FreeHistory
    {
        public int UrlVisited { get; set; }
        public int UrlBlocked { get; set; }
        public int CategoryBlocked { get; set; }
        public int AppsBlocked { get; set; }
        public int CallLog { get; set; }
        public int SMSLog { get; set; }
        public int GeoLocation { get; set; }
        public string DateModified { get; set; }
        public int UserID { get; set; }
    }
}
