/*
 * Backs a report of the devices with the most blocks for the signed-in user, shown as a ranked
 * table and as chart data over the last 1, 7 or 30 days. Construction and each period command call
 * LoadTopDeviceBlockList. That method reads JSON from the report service, rebuilds DeviceList and
 * DeviceGraphList, and tops the chart up with blank entries. The command handlers then move the
 * highlight to the chosen period's button, and exceptions are logged through ErrorAnalytics rather
 * than rethrown.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Media;

using GalaSoft.MvvmLight.Command;

using BeldaZo.Common;
using BeldaZo.Model;

using LorroRen.Common;

namespace BeldaZo.ViewModel.Report
{
    public class TopDevicesBlockedViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Table rows. Each load assigns a brand-new collection, so code keeping the old reference
        /// sees no later rows.
        /// </summary>
        private  System.Collections.ObjectModel.ObservableCollection<UserDevices> _deviceList;
        /// <summary>
        /// Chart items: one per returned device, then blank padding up to 10.
        /// </summary>
        private System.Collections.ObjectModel.ObservableCollection<DeviceGraph> _deviceGraphlist;
    
        /// <summary>
        /// Selector colours: the active period shows white text on the accent brush, and the
        /// inactive ones show black text on transparent.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;

        /// <summary>
        /// Setters notify unconditionally, even for an unchanged value; SetProperty below is the
        /// form that checks for equality.
        /// </summary>
        public System.Collections.ObjectModel.ObservableCollection<UserDevices> DeviceList
        {
            get { return _deviceList; }
            set { _deviceList = value; OnPropertyChanged("DeviceList"); }
        }
        public System.Collections.ObjectModel.ObservableCollection<DeviceGraph> DeviceGraphList
        {
            get { return _deviceGraphlist; }
            set { _deviceGraphlist = value; OnPropertyChanged("DeviceGraphList"); }
        }
        public Brush DayForeGround
        {
            get { return _dayforeground; }
            set { _dayforeground = value; OnPropertyChanged("DayForeGround"); }
        }
        public Brush WeekForeGround
        {
            get { return _weekforeground; }
            set { _weekforeground = value; OnPropertyChanged("WeekForeGround"); }
        }
        public Brush MonthForeGround
        {
            get { return _monthforeground; }
            set { _monthforeground = value; OnPropertyChanged("MonthForeGround"); }
        }
        public Brush DayBackground
        {
            get { return _daybackground; }
            set { _daybackground = value; OnPropertyChanged("DayBackground"); }
        }
        public Brush MonthBackground
        {
            get { return _monthbackground; }
            set { _monthbackground = value; OnPropertyChanged("MonthBackground"); }
        }
        public Brush WeekBackground
        {
            get { return _weekbackground; }
            set { _weekbackground = value; OnPropertyChanged("WeekBackground"); }
        }
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }
        public TopDevicesBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);
                // Month is the default. The field is set directly, so no notification goes out for
                // it, and the Day and Week backgrounds remain null until a command runs.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                // Fetching during construction means creating this view model waits on the network
                // call.
                LoadTopDeviceBlockList(30);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "TopDevicesBlockedViewModel");
            }
        }
        private void OnLastMonth(object obj)
        {
            try
            {
                // The load logs its own failures, so the brush updates below still run after a
                // failed fetch.
                LoadTopDeviceBlockList(30);
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopDevicesBlockedViewModel");
            }
        }
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopDeviceBlockList(7);
                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopDevicesBlockedViewModel");
            }
        }
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopDeviceBlockList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopDevicesBlockedViewModel");
            }
        }
        /// <summary>
        /// days is passed unchanged as the Range parameter; the callers here use 1, 7 and 30.
        /// </summary>
        public void LoadTopDeviceBlockList(int days)
        {
            try
            {
                string userName = CommonSettings.userInfo.username;
                int userID = CommonSettings.userInfo.userID;
                // Lists are replaced before the fetch, so a skipped or failed request shows empty
                // lists rather than the previous period's data.
                DeviceList = new System.Collections.ObjectModel.ObservableCollection<UserDevices>();
                DeviceGraphList = new System.Collections.ObjectModel.ObservableCollection<DeviceGraph>();
                // No request is sent for a userID of 0 or below: the table stays empty and the
                // chart gets 10 blank entries.
                if (userID > 0)
                {
                    string baseURI = CommonSettings.ReportBaseURI;
                    string action = "Top10DevicesBlocked";
                    string appName = CommonSettings.ApplicationName;
                    string apiKey = CommonSettings.ApiKey;
                    // Device is sent with no value; for example, userID 42 and days 30 end the
                    // query with &Userid=42&Range=30&Device=.
                    string siteURL = baseURI + action + "?appname=" + appName + "&apikey=" + apiKey + "&Userid=" + userID + "&Range=" + days + "&Device=";
                    HttpWebRequest req = (HttpWebRequest)WebRequest.Create(siteURL);
                    // The call is synchronous, so the calling thread waits for the full response.
                    // An error status throws a WebException, which the catch at the end handles.
                    var response = req.GetResponse();
                    var streamResponse = response.GetResponseStream();
                    var streamRead = new System.IO.StreamReader(streamResponse);
                    var DResult = streamRead.ReadToEnd();
                    JavaScriptSerializer serializer = new JavaScriptSerializer();
                    // Each JSON array item is mapped onto UserDevices by property name. A null
                    // result leaves both lists unfilled before padding.
                    List<UserDevices> openApp = serializer.Deserialize<List<UserDevices>>(DResult);
                    if (openApp != null)
                    {
                        int rowCount = openApp.Count;
                        // For an empty array the table gets one placeholder row, with the
                        // localized no-records text as its rank and empty Device, FriendlyName and
                        // Count.
                        if (rowCount == 0)
                        {
                            UserDevices applicationUsage = new UserDevices();
                            applicationUsage.SINumber = LorroRen.Resources.No_record_found;
                            applicationUsage.Device = ("");
                            applicationUsage.FriendlyName = ("");
                            applicationUsage.Count = ("");
                            DeviceList.Add(applicationUsage);
                        }
                        else
                        {
                            for (int z = 0; z < rowCount; z++)
                            {
                                UserDevices devices = new UserDevices();
                                DeviceGraph devicegraph = new DeviceGraph();
                                // Rank is the 1-based position in server order, so the first
                                // device gets "1".
                                devices.SINumber = (z + 1).ToString();
                                // The chart label is the response's FriendlyName.
                                devices.Device = (openApp[z].Device);
                                // The table keeps both the raw Device value and FriendlyName for
                                // each row.
                                devices.FriendlyName = (openApp[z].FriendlyName);
                                devicegraph.Name = (openApp[z].FriendlyName);
                                devices.Count = openApp[z].Count;
                                // Count is a string. Convert.ToInt32 turns null into 0 but throws
                                // on non-numeric text, which ends the loop early and skips the
                                // padding.
                                devicegraph.Count = Convert.ToInt32(openApp[z].Count);
                                DeviceList.Add(devices);
                                DeviceGraphList.Add(devicegraph);
                            }
                        }
                    }
                }
                // Tops the chart up to at least 10 zero-count entries whose names are spaces. For
                // example, 4 devices add 6 blanks, while 12 add none and all 12 stay.
                for (int i = DeviceGraphList.Count; i < 10; i++)
                {
                    DeviceGraph devicegraph = new DeviceGraph();
                    devicegraph.Name = "           ";
                    devicegraph.Count = 0;
                    DeviceGraphList.Add(devicegraph);
                }
                // Re-announces the property after padding so bindings re-read the completed list.
                OnPropertyChanged("DeviceGraphList");
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopDeviceBlockListInTopDevicesBlockedViewModel");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Compares with Equals. An equal value returns false with no notification; otherwise the
        /// value is stored and announced under the caller's member name.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] String propertyName = null)
        {
            if (Equals(storage, value))
            {
                return false;
            }
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        /// <summary>
        /// Chart item built from a row's FriendlyName and its Count as an integer.
        /// </summary>
        public class DeviceGraph
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }
    }
}
