/*
 * Fetches the top SMS numbers for the current device from the report service and exposes them for
 * binding as a numbered table and a bar-chart series. LoadTopSMSList rebuilds both collections on
 * each call, using user, device and endpoint values from CommonSettings. The constructor loads 30
 * days. The LastDay, LastWeek and LastMonth commands reload with 1, 7 or 30 days and then
 * highlight the matching range button. Errors are logged through ErrorAnalytics instead of
 * propagating.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using GalaSoft.MvvmLight.Command;
using System.Net;
using System.Web.Script.Serialization;
using BeldaZo.Common;
using BeldaZo.Model;
using System;
using System.IO;
using System.Web;
using System.Windows.Media;
using System.Runtime.CompilerServices;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceSMSUsageViewModel : INotifyPropertyChanged
    {
        #region Variables
        /// <summary>
        /// Table rows, replaced with a new instance on each load.
        /// </summary>
        ObservableCollection<SMS> _smsList;
        /// <summary>
        /// Chart series. Its setter raises no notification, so LoadTopSMSList raises "SMSGraphList"
        /// itself once the series is complete.
        /// </summary>
        ObservableCollection<TopSMSUsageViewModel.SMSGraph> _smsGraphlist;
        /// <summary>
        /// Text brushes for the range buttons: White for the selected range and Black for the
        /// others.
        /// </summary>
        Brush _dayforeground;
        Brush _weekforeground;
        Brush _monthforeground;

        /// <summary>
        /// Background brushes for the range buttons: the parsed highlight brush for the selected
        /// one and Transparent for the rest.
        /// </summary>
        Brush _daybackground;
        Brush _monthbackground;
        Brush _weekbackground;
        #endregion
        #region Properties
        public ObservableCollection<SMS> SMSList
        {
            get { return _smsList; }
            set
            {
                _smsList = value;
                OnPropertyChanged("SMSList");
            }
        }
        public ObservableCollection<TopSMSUsageViewModel.SMSGraph> SMSGraphList
        {
            get { return _smsGraphlist; }
            set
            {
                _smsGraphlist = value;
            }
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
            set
            {
                _monthforeground = value;
                OnPropertyChanged("MonthForeGround");

            }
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
        #endregion
        #region Methods
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }
        /// <summary>
        /// Loads 30 days first, so Month starts selected. Its background is written to the field
        /// directly, so no notification is raised for it and bindings read it on their first get.
        /// The load catches its own errors, so the commands are still created when it fails.
        /// </summary>
        public DeviceSMSUsageViewModel()
        {
            try
            {
                LoadTopSMSList(30);
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);
                _monthbackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceSMSUsageViewModel");
            }
        }
        /// <summary>
        /// Reloads 30 days and highlights Month. Because LoadTopSMSList handles its own exceptions,
        /// the brushes update even after a failed load.
        /// </summary>
        void OnLastMonth(object obj)
        {
            try
            {
                LoadTopSMSList(30);
                MonthBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceSMSUsageViewModel");
            }
        }
        /// <summary>
        /// Same steps with a 7-day range and Week highlighted.
        /// </summary>
        void OnLastWeek(object obj)
        {
            try
            {
                LoadTopSMSList(7);
                WeekBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceSMSUsageViewModel");
            }
        }
        /// <summary>
        /// Same steps with a 1-day range and Day highlighted.
        /// </summary>
        void OnLastDay(object obj)
        {
            try
            {
                LoadTopSMSList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceSMSUsageViewModel");

            }
        }
        /// <summary>
        /// Replaces both collections before checking the user, so a userID of zero or less leaves
        /// them empty and sends no request. SMSGraphList is filled in place without notification,
        /// so the single OnPropertyChanged at the end is what makes the chart read the finished
        /// list.
        /// </summary>
        public void LoadTopSMSList(int days)
        {
            try
            {
                var reportToken = CommonSettings.Reporttocken;
                var username = CommonSettings.userInfo.username;
                int userID = CommonSettings.userInfo.userID;
                string DeviceName = CommonSettings.DeviceId;
                SMSList = new ObservableCollection<SMS>();
                SMSGraphList = new ObservableCollection<TopSMSUsageViewModel.SMSGraph>();
                if (userID > 0)
                {
                    string BaseURI = CommonSettings.ReportBaseURI;
                    string API = "Top10SMS";
                    var appName = CommonSettings.ApplicationName;
                    var ApiKey = CommonSettings.ApiKey;
                    HttpWebRequest requestReport = (HttpWebRequest)WebRequest.Create(BaseURI + API + "?appname=" + appName + "&apikey=" + ApiKey + "&Userid=" + userID + "&Range=" + days + "&Device=" + DeviceName);
                    // Blocks until the service replies. A network error or error status throws
                    // here and lands in the catch.
                    HttpWebResponse responseReport = (HttpWebResponse)requestReport.GetResponse();
                    StreamReader sr = new StreamReader(responseReport.GetResponseStream());
                    string results = sr.ReadToEnd();
                    JavaScriptSerializer ser = new JavaScriptSerializer();
                    List<SMS> calldata = new List<SMS>();
                    // A JSON null gives null, which skips both branches and leaves both lists
                    // empty.
                    calldata = ser.Deserialize<List<SMS>>(results);
                    if (calldata != null)
                    {
                        int rowCount = calldata.Count;
                        // For an empty array, the table gets one row carrying the localized
                        // no-records text, and SMSGraphList becomes null, so the chart binding
                        // receives null rather than blank bars.
                        if (rowCount == 0)
                        {
                            SMS placeholderRow = new SMS();
                            placeholderRow.SINumber = LorroRen.Resources.No_records_found;
                            placeholderRow.Number = "";
                            placeholderRow.Count = "";
                            SMSList.Add(placeholderRow);
                            SMSGraphList = null;
                        }
                        else
                        {
                            // Every returned row goes to both the table and the chart with no
                            // ten-row cap, so 12 numbers give 12 bars.
                            for (var i = 0; i < rowCount; i++)
                            {
                                SMS smsdata = new SMS();
                                TopSMSUsageViewModel.SMSGraph block = new TopSMSUsageViewModel.SMSGraph();
                                int ii = i + 1;
                                smsdata.SINumber = ii.ToString();
                                smsdata.Number = calldata[i].Number;
                                block.Number = calldata[i].Number;
                                smsdata.Count = calldata[i].Count;
                                // Convert.ToInt32 yields 0 for a null string and throws on empty
                                // or non-numeric text, which ends the loop through the catch.
                                block.Count = Convert.ToInt32(calldata[i].Count);
                                SMSList.Add(smsdata);
                                SMSGraphList.Add(block);
                            }
                            // Pads to ten bars only when rows came back. For example, 4 numbers
                            // add 6 blank bars, and 10 or more add none.
                            for (var i = SMSGraphList.Count; i < 10; i++)
                            {
                                TopSMSUsageViewModel.SMSGraph g = new TopSMSUsageViewModel.SMSGraph();
                                g.Number = "          ";
                                g.Count = 0;
                                SMSGraphList.Add(g);
                            }
                        }
                    }
                }
                // Reached for a non-positive userID, a null reply, an empty reply and a full reply
                // alike. An exception above skips it, so the chart is then not told about the
                // replaced list.
                OnPropertyChanged("SMSGraphList");
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopSMSListInDeviceSMSUsageViewModel");
            }
        }
        #endregion
        #region INotifyPropertyChanged implementation

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged only when at least one handler is subscribed.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Assigns and notifies only when object.Equals reports a change, and returns whether it
        /// did.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value))
            {
                return false;
            }

            storage = value;
            this.OnPropertyChanged(propertyName);
            return true;
        }
        #endregion
    }
}
