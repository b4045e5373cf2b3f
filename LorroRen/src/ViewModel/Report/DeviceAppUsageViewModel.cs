/*
 * Fetches a device's most-used applications for the last 1, 7 or 30 days from a report web
 * service. It exposes them twice: as numbered table rows in AppList and as name/count graph points
 * in AppGraphList. Each range command reloads the data through LoadTopAppList and then recolors
 * the three range selectors, so the chosen one alone has the highlight background and white text.
 * The constructor starts on the 30-day range. The request takes its user, device, base address and
 * key from CommonSettings, and failures inside each method are caught and logged through
 * ErrorAnalytics rather than passed to the view.
 */
using GalaSoft.MvvmLight.Command;
using BeldaZo.Model;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Application = BeldaZo.Model.Application;


namespace BeldaZo.ViewModel.Report
{
    public class DeviceAppUsageViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Table rows, replaced by a fresh collection at the start of every load so that two ranges
        /// never share rows.
        /// </summary>
        private ObservableCollection<Application> _appList;
        /// <summary>
        /// Graph points, replaced by a fresh collection on each load and set to null when the
        /// service returns an empty list.
        /// </summary>
        private ObservableCollection<AdminDeviceReportViewModel.AppGraph> _appGraphlist;
        /// <summary>
        /// Brushes for the three range selectors. The selected range gets the highlight background
        /// and a white foreground; the other two get transparent and black.
        /// </summary>
        private Brush _dayforeground, _weekforeground, _monthforeground, _daybackground, _monthbackground, _weekbackground;
        public ObservableCollection<AdminDeviceReportViewModel.AppGraph> AppGraphList
        {
            get
            {
                return _appGraphlist;
            }
            set
            {
                _appGraphlist = value;
                OnPropertyChanged("AppGraphList");
            }
        }
        public ObservableCollection<Application> AppList
        {
            get
            {
                return _appList;
            }
            set
            {
                _appList = value;
                OnPropertyChanged("AppList");
            }

        }
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }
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
        /// Wires the commands, marks the 30-day range as selected and loads it. The month
        /// background is written straight to its field, and the day and week backgrounds stay null
        /// until a command sets them to transparent.
        /// </summary>
        public DeviceAppUsageViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);

                _monthbackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                // Loads 30 days to match the month selector highlighted above.
                LoadTopAppList(30);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceAppUsageViewModel");
            }

        }
        /// <summary>
        /// Reloads the 30-day range, then moves the highlight to the month selector. LoadTopAppList
        /// catches its own failures, so the brushes still change when the request fails; this catch
        /// only sees errors from the brush conversion or the setters.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadTopAppList(30);
                MonthBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceAppUsageViewModel");
            }
        }
        /// <summary>
        /// Works like OnLastMonth, but for a 7-day range with the week selector highlighted.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopAppList(7);
                WeekBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceAppUsageViewModel");
            }
        }
        /// <summary>
        /// Works like OnLastMonth, but for a 1-day range with the day selector highlighted.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopAppList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceAppUsageViewModel");
            }
        }
        /// <summary>
        /// Replaces both collections. Then, only for a positive user id, it requests the
        /// Top10AppsUsed report for the given number of days and copies each returned entry into a
        /// numbered row and a graph point. With a user id of zero or less, no request is made and
        /// both collections stay empty. An exception, such as a failed request or a non-numeric
        /// count, is logged and keeps the rows added before it.
        /// </summary>
        public void LoadTopAppList(int days)
        {
            try
            {
                string token = Common.CommonSettings.Reporttocken;
                string username = Common.CommonSettings.userInfo.username;
                int uids = Common.CommonSettings.userInfo.userID;
                string deviceId = Common.CommonSettings.DeviceId;
                AppGraphList = new ObservableCollection<AdminDeviceReportViewModel.AppGraph>();
                AppList = new ObservableCollection<Application>();
                if (uids > 0)
                {
                    var appuri = Common.CommonSettings.ReportBaseURI;
                    var appapi = "Top10AppsUsed";
                    string appnames = Common.CommonSettings.ApplicationName;
                    string api = Common.CommonSettings.ApiKey;
                    // The query carries application name, key, user id, Range in days and device
                    // id; the weekly command sends Range=7.
                    var appreq = appuri + appapi + "?appname=" + appnames + "&apikey=" + api + "&Userid=" + uids + "&Range=" + days + "&Device=" + deviceId;
                    WebRequest appnames1 = WebRequest.Create(appreq);
                    WebResponse response = appnames1.GetResponse();
                    string res = new System.IO.StreamReader(response.GetResponseStream()).ReadToEnd();
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    // The body is read as a JSON array of Application objects; a null result skips
                    // all filling and leaves both collections empty.
                    var list = js.Deserialize<System.Collections.Generic.List<Application>>(res);
                    if (list != null)
                    {
                        int count = list.Count;
                        // An empty result becomes one placeholder row whose serial column holds
                        // the localized no-record text, and the graph is set to null rather than
                        // left empty.
                        if (count == 0)
                        {
                            Application a = new Application();
                            a.SINumber = LorroRen.Resources.No_record_found;
                            a.AppName = "";
                            a.Count = "";
                            AppList.Add(a);
                            AppGraphList = null;
                        }
                        else
                        {
                            for (int i = 0; i < count; i++)
                            {
                                Application ADTop10App = new Application();
                                AdminDeviceReportViewModel.AppGraph ADTop10Graph = new AdminDeviceReportViewModel.AppGraph();
                                // Serial numbers are 1-based in the order the service returned
                                // them, so the third entry gets "3".
                                ADTop10App.SINumber = (i + 1).ToString();
                                ADTop10App.AppName = list[i].AppName;
                                ADTop10Graph.Name = list[i].AppName;
                                // The label drops every "com." occurrence and then keeps only the
                                // text after the last dot: "com.example.app" becomes "example.app"
                                // and then "app".
                                ADTop10Graph.Name = ADTop10Graph.Name.Replace("com.", string.Empty);
                                ADTop10Graph.Name = splitstring(ADTop10Graph.Name);
                                ADTop10App.Count = list[i].Count;
                                // Count is a string in the table and an int in the graph.
                                // Convert.ToInt32 turns a null string into 0 and throws
                                // FormatException on non-numeric text, which ends the loop through
                                // the catch.
                                ADTop10Graph.Count = Convert.ToInt32(list[i].Count);
                                AppList.Add(ADTop10App);
                                AppGraphList.Add(ADTop10Graph);
                            }
                        }
                    }
                }
                // Raised after filling so that bindings read AppGraphList again in its final
                // state, including the null set for an empty result.
                OnPropertyChanged("AppGraphList");
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopAppListInDeviceAppUsageViewModel");
            }

        }
        /// <summary>
        /// Returns the part of name after its last '.', found by cutting at the first dot until
        /// none is left. A name with no dot comes back unchanged, and "a." yields an empty string.
        /// A null name throws on Contains, which is logged and turned into string.Empty.
        /// </summary>
        public string splitstring(string name)
        {
            try
            {
                string change = name;
                while (change.Contains('.'))
                {
                    int a = change.IndexOf('.');
                    change = change.Substring(a + 1);
                }
                return change;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "splitstringInDeviceAppUsageViewModel");
                return string.Empty;
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        void OnPropertyChanged(string propertyName)
        {
            // The handler is copied first, so a subscriber removed on another thread between the
            // null check and the call cannot cause a null invocation.
            var changed = PropertyChanged;
            if (changed != null)
                changed.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Assigns and notifies only when object.Equals reports a different value, and returns
        /// whether anything changed. The property name defaults to the calling member through
        /// CallerMemberName.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value))
                return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }

}
