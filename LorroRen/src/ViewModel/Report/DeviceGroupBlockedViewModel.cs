/*
 * Fetches the settings blocked most often for the current user and device from the report service.
 * It shows them as a ranked table in GroupList and as a graph series in GroupGraphList, which a
 * completed load pads to at least twenty entries. The Day, Week and Month commands reload with a
 * range of 1, 7 or 30 days and restyle six brushes so that only the chosen range selector looks
 * selected. LoadTopGroupBlockList rebuilds both collections from scratch on every call, using the
 * user, device and service values held in CommonSettings. Errors are logged through ErrorAnalytics
 * and never rethrown.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using System.Net;
using System.Web.Script.Serialization;
using static BeldaZo.ViewModel.Report.TopGroupsBlockedViewModel;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceGroupBlockedViewModel : INotifyPropertyChanged
    {
        #region properties
        /// <summary>
        /// Backing fields; each load replaces these with new collections rather than clearing them.
        /// </summary>
        private ObservableCollection<Group> _groupList;
        private ObservableCollection<GroupGraph> _groupGraphlist;
        /// <summary>
        /// The setter notifies on every assignment, even with an unchanged value, so a reload
        /// always reaches the bound table.
        /// </summary>
        public ObservableCollection<Group> GroupList
        {
            get
            {
                return _groupList;
            }
            set
            {
                _groupList = value;
                OnPropertyChanged("GroupList");
            }
        }

        /// <summary>
        /// After a load that finishes without an exception, this holds the larger of 20 and the
        /// number of results, with real entries ahead of the blank padding.
        /// </summary>
        public ObservableCollection<GroupGraph> GroupGraphList
        {
            get { return _groupGraphlist; }
            set
            {
                _groupGraphlist = value;
                OnPropertyChanged("GroupGraphList");
            }
        }
        /// <summary>
        /// The range handlers set all six brushes together: the selected range gets the highlight
        /// background and white text, and the other two get transparent backgrounds and black text.
        /// </summary>
        public Brush DayForeGround
        {
            get { return _dayforeground; }
            set
            {
                _dayforeground = value;
                OnPropertyChanged("DayForeGround");
            }
        }
        public Brush WeekForeGround
        {
            get { return _weekforeground; }
            set
            {
                _weekforeground = value;
                OnPropertyChanged("WeekForeGround");
            }
        }
        public Brush MonthForeGround
        {
            get { return _monthforeground; }
            set
            {
                _monthforeground = value;
                OnPropertyChanged("MonthForeGround");
            }
        }
        public Brush DayBackground
        {
            get { return _daybackground; }
            set
            {
                _daybackground = value;
                OnPropertyChanged("DayBackground");
            }
        }
        public Brush MonthBackground
        {
            get { return _monthbackground; }
            set
            {
                _monthbackground = value;
                OnPropertyChanged("MonthBackground");
            }
        }

        public Brush WeekBackground
        {
            get { return _weekbackground; }
            set
            {
                _weekbackground = value;
                OnPropertyChanged("WeekBackground");
            }
        }
        /// <summary>
        /// Backing fields; the day and week backgrounds remain null until one of the handlers runs.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;
        #endregion
        #region Constructor
        /// <summary>
        /// Creates the commands and the month-selected styling first and loads 30 days last. The
        /// loader handles its own exceptions, so this catch only covers the setup steps.
        /// </summary>
        public DeviceGroupBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);

                // Set on the field, bypassing the notification; nothing can be subscribed during
                // construction, and a binding reads the value when it attaches.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");

                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                LoadTopGroupBlockList(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceGroupBlockedViewModel");
            }
        }

        /// <summary>
        /// Bound to the range selectors; the command parameter is ignored by every handler.
        /// </summary>
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }

        /// <summary>
        /// Reloads 30 days and then styles the month selector as chosen. The styling happens even
        /// if the load failed, because the loader does not rethrow.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadTopGroupBlockList(30);
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceGroupBlockedViewModel");
            }
        }

        /// <summary>
        /// Same as OnLastMonth, but with a 7-day range and the week selector highlighted.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopGroupBlockList(7);
                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceGroupBlockedViewModel");
            }
        }

        /// <summary>
        /// Same as OnLastMonth, but with a 1-day range and the day selector highlighted.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopGroupBlockList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceGroupBlockedViewModel");
            }
        }

        #endregion Constructor
        #region Method
        /// <summary>
        /// Calls the Top10SettingsBlocked report for the last days days and refills GroupList and
        /// GroupGraphList. The request runs synchronously on the caller's thread.
        /// </summary>
        public void LoadTopGroupBlockList(int days)
        {
            try
            {
                string token = CommonSettings.Reporttocken;
                string deviceid = CommonSettings.DeviceId;
                string username = CommonSettings.userInfo.username;
                int userid = CommonSettings.userInfo.userID;
                // Resetting happens before the user check. A user id of zero or less sends no
                // request and leaves an empty table, and the padding below still fills the graph
                // with 20 blank entries.
                GroupList = new ObservableCollection<Model.Group>();
                GroupGraphList = new ObservableCollection<GroupGraph>();
                if (userid > 0)
                {
                    string ReportServiceURI = CommonSettings.ReportBaseURI;
                    string function = "Top10SettingsBlocked";
                    string appname = CommonSettings.ApplicationName;
                    string apikey = CommonSettings.ApiKey;

                    string responseString = "";
                    // Values are joined into the query without URL encoding, so the settings
                    // values and the device id must already be URL-safe; for example, days = 1
                    // produces "&Range=1".
                    var webRequest = (HttpWebRequest)WebRequest.Create(ReportServiceURI + function + "?appname=" + appname + "&apikey=" + apikey + "&Userid=" + userid
                        + "&Range=" + days + "&Device=" + deviceid);
                    // GetResponse throws WebException for a transport failure or an error status.
                    // The catch logs it, and the padding is skipped, so the graph stays empty.
                    var response = webRequest.GetResponse();
                    var stream = response.GetResponseStream();
                    var streamReader = new StreamReader(stream);
                    responseString = streamReader.ReadToEnd();
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    // Expects a JSON array of Group objects. A body of JSON null yields null,
                    // which leaves the table empty and the graph made of padding only.
                    var DeviceUsages = js.Deserialize<List<Model.Group>>(responseString);
                    if (DeviceUsages != null)
                    {
                        int nDeviceCount = DeviceUsages.Count;
                        // No results yields one placeholder row with the localized no-record text
                        // in SINumber and empty name and count; the graph then receives twenty
                        // blank entries from the padding.
                        if (nDeviceCount == 0)
                        {
                            Group objTopDevicesUsageModel = new Group();
                            objTopDevicesUsageModel.SINumber = LorroRen.Resources.No_record_found;
                            objTopDevicesUsageModel.SettingName = "";
                            objTopDevicesUsageModel.Count = "";
                            GroupList.Add(objTopDevicesUsageModel);
                        }
                        else
                        {
                            for (int i = 0; i < nDeviceCount; i++)
                            {
                                Group objTopDevicesUsageModel = new Group();
                                GroupGraph DevicegraphViewModel = new GroupGraph();
                                // The rank follows the order of the reply, starting at 1.
                                objTopDevicesUsageModel.SINumber = (i + 1).ToString();
                                objTopDevicesUsageModel.SettingName = DeviceUsages[i].SettingName;
                                DevicegraphViewModel.Name = DeviceUsages[i].SettingName;
                                objTopDevicesUsageModel.Count = DeviceUsages[i].Count;
                                // Convert.ToInt32 returns 0 for a null count and throws for text
                                // that is not a number; the exception goes to the catch and
                                // bypasses the padding.
                                DevicegraphViewModel.Count = Convert.ToInt32(DeviceUsages[i].Count);
                                // Each result is added to both lists, and the graph has no
                                // ten-entry cap.
                                GroupList.Add(objTopDevicesUsageModel);
                                GroupGraphList.Add(DevicegraphViewModel);
                            }
                        }
                    }
                }
                // Runs after the user and null checks on every load that reaches this point. For
                // example, 7 results give 7 real and 13 blank entries, while 30 results give 30
                // entries and no padding.
                for (int i = GroupGraphList.Count; i < 20; i++)
                {
                    GroupGraph DevicegraphViewModel = new GroupGraph();
                    DevicegraphViewModel.Name = "           ";
                    DevicegraphViewModel.Count = 0;
                    GroupGraphList.Add(DevicegraphViewModel);
                }
                // Notifies again once padding is complete, so bindings that refresh only on
                // property change see the final series.
                OnPropertyChanged("GroupGraphList");
            }
            catch (Exception Ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(Ex, "LoadTopGroupBlockListInDeviceGroupBlockedViewModel");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raises PropertyChanged with the given name when at least one handler is attached, and
        /// otherwise does nothing.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        /// <summary>
        /// Assigns and notifies only when object.Equals reports a different value, and returns
        /// whether it assigned. CallerMemberName supplies the property name when called from a
        /// setter.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;
            storage = value;
            this.OnPropertyChanged(propertyName);
            return true;
        }
        #endregion

    }
}
