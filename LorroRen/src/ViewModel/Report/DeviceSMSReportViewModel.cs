/*
 * Fetches per-day SMS counts for the current device from the report service and exposes them for
 * binding as a numbered table and a ten-bar chart series. LoadSMSDetails rebuilds the collections
 * on every call, taking the user, device and endpoint values from CommonSettings. The constructor
 * loads a 30-day range. The LastDay, LastWeek and LastMonth commands reload with 1, 7 or 30 days
 * and then recolour the three range buttons so only the chosen one is highlighted. Failures are
 * logged through ErrorAnalytics rather than thrown to the caller.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Net;
using System.Web.Script.Serialization;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using System;
using System.IO;
using System.Web;
using System.Runtime.CompilerServices;
using System.Net.Http.Headers;
using System.Windows;
using System.Windows.Media;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceSMSReportViewModel : INotifyPropertyChanged
    {
        #region Variables

        /// <summary>
        /// Table rows. Each load assigns a new instance, and the setter's notification makes
        /// bindings switch to it.
        /// </summary>
        private ObservableCollection<SMSData> _smsdata;
        /// <summary>
        /// Chart series built from at most the first ten returned days, then padded to exactly ten
        /// entries.
        /// </summary>
        private ObservableCollection<CallGraph> _loggraph;
        /// <summary>
        /// Replaced with an empty collection on each load, and no code in this class adds to it.
        /// </summary>
        private ObservableCollection<CallGraph> _blockgraph;

        /// <summary>
        /// Text brushes for the three range buttons: the selected range gets White and the other
        /// two get Black.
        /// </summary>
        Brush _dayforeground;
        Brush _weekforeground;
        Brush _monthforeground;

        /// <summary>
        /// Background brushes for the same buttons: the selected one gets the brush parsed from the
        /// hex string, and the others get Transparent.
        /// </summary>
        Brush _daybackground;
        Brush _monthbackground;
        Brush _weekbackground;

        #endregion
        #region Properties

        public ObservableCollection<SMSData> SMSData
        {
            get
            {
                return _smsdata;
            }
            set
            {
                _smsdata = value;
                OnPropertyChanged("SMSData");
            }
        }
        public ObservableCollection<CallGraph> LogGraph
        {
            get
            {
                return _loggraph;
            }
            set
            {
                _loggraph = value;
                OnPropertyChanged("LogGraph");
            }
        }
        public ObservableCollection<CallGraph> BlockGraph
        {
            get
            {
                return _blockgraph;
            }
            set
            {
                _blockgraph = value;
                OnPropertyChanged("BlockGraph");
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
        /// Loads the 30-day range first, so Month starts as the selected button. Its background is
        /// written straight to the field, so no PropertyChanged is raised for it and the binding
        /// picks it up on its first read. LoadSMSDetails catches its own errors, so a failed load
        /// still lets the commands be created.
        /// </summary>
        public DeviceSMSReportViewModel()
        {
            try
            {
                LoadSMSDetails(30);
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
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceSMSReportViewModel");
            }
        }
        /// <summary>
        /// Reloads with a 30-day range and marks Month as selected. LoadSMSDetails logs its own
        /// failures, so the brushes change even when the load fails.
        /// </summary>
        void OnLastMonth(object obj)
        {
            try
            {
                LoadSMSDetails(30);
                MonthBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceSMSReportViewModel");
            }
        }
        /// <summary>
        /// Same steps as OnLastMonth, with a 7-day range and Week highlighted.
        /// </summary>
        void OnLastWeek(object obj)
        {
            try
            {
                LoadSMSDetails(7);
                WeekBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceSMSReportViewModel");
            }
        }
        /// <summary>
        /// Same steps as OnLastMonth, with a 1-day range and Day highlighted.
        /// </summary>
        void OnLastDay(object obj)
        {
            try
            {
                LoadSMSDetails(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceSMSReportViewModel");
            }
        }
        /// <summary>
        /// Replaces all three collections before checking the user. With a userID of zero or less,
        /// the view shows empty lists and no request is sent. The request is a blocking GET whose
        /// Range parameter carries the given day count.
        /// </summary>
        public void LoadSMSDetails(int days)
        {
            try
            {
                var reportToken = CommonSettings.Reporttocken;
                var username = CommonSettings.userInfo.username;
                var userID = CommonSettings.userInfo.userID;
                var DeviceName = CommonSettings.DeviceId;
                SMSData = new ObservableCollection<SMSData>();
                BlockGraph = new ObservableCollection<CallGraph>();
                LogGraph = new ObservableCollection<CallGraph>();
                if (userID > 0)
                {
                    string BaseURI = CommonSettings.ReportBaseURI;
                    string API = "SMSPerDay";
                    var appName = CommonSettings.ApplicationName;
                    var ApiKey = CommonSettings.ApiKey;
                    HttpWebRequest requestReport = (HttpWebRequest)WebRequest.Create(BaseURI + API + "?appname=" + appName + "&apikey=" + ApiKey + "&Userid=" + userID + "&Range=" + days + "&Device=" + DeviceName);
                    // GetResponse blocks until the reply arrives and throws on transport errors or
                    // error status codes. The catch below logs the error, and the collections keep
                    // any rows added before it.
                    HttpWebResponse responseReport = (HttpWebResponse)requestReport.GetResponse();
                    StreamReader sr = new StreamReader(responseReport.GetResponseStream());
                    string results = sr.ReadToEnd();
                    JavaScriptSerializer ser = new JavaScriptSerializer();
                    List<SMSData> smsData = new List<SMSData>();
                    // The body is read as a JSON array. A literal null yields null here, which
                    // skips the table but still receives the ten padded chart entries below.
                    smsData = ser.Deserialize<List<SMSData>>(results);                   
                    if (smsData != null)
                    {
                        int rowCount = smsData.Count;
                        // An empty array produces one row whose SINumber holds the localized
                        // no-record text and whose other fields are blank, so a valid user never
                        // sees an empty table.
                        if (rowCount == 0)
                        {
                            SMSData placeholderRow = new SMSData();
                            placeholderRow.SINumber = LorroRen.Resources.No_record_found;
                            placeholderRow.Count = "";
                            placeholderRow.LogDate = "";
                            SMSData.Add(placeholderRow);
                        }
                        else
                        {
                            for (var i = 0; i < rowCount; i++)
                            {
                                SMSData smsdata = new SMSData();
                                // SINumber is the 1-based position, so the third returned day is
                                // shown as "3".
                                int ii = i + 1;
                                smsdata.SINumber = ii.ToString();
                                smsdata.Count = smsData[i].Count;
                                // Keeps the first ten characters of the service's date string. A
                                // shorter string throws, and the catch then ends the load.
                                smsdata.LogDate = smsData[i].LogDate.Substring(0, 10);
                                SMSData.Add(smsdata);
                                // Only indices 0 to 9 reach the chart, so a 15-day reply gives 15
                                // table rows but 10 bars.
                                if (i < 10)
                                {
                                    var g = new CallGraph();
                                    g.Date = smsData[i].LogDate.Substring(0, 10);
                                    // Convert.ToInt32 returns 0 for a null string but throws on
                                    // empty or non-numeric text.
                                    g.Count = Convert.ToInt32(smsData[i].Count);
                                    LogGraph.Add(g);
                                }
                            }
                        }
                    }
                    // Pads the chart to ten bars with blank labels and zero counts, which keeps
                    // its width fixed. For example, 3 returned days add 7 blanks, and an empty or
                    // null reply adds all 10.
                    for (var i = LogGraph.Count; i < 10; i++)
                    {
                        var g = new CallGraph();
                        g.Date = "          ";
                        g.Count = 0;
                        LogGraph.Add(g);
                    }
                }
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSMSDetailsInDeviceSMSReportViewModel");
            }
        }
        #endregion
        #region INotifyPropertyChanged implementation

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged only when a handler is attached. The property setters call it
        /// unconditionally, even when the value has not changed.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Stores the value and raises a notification named after the calling member. If
        /// object.Equals finds the value equal to the current one, it returns false and raises
        /// nothing.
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
