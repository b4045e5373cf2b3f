/*
 * Fetches per-day site counts for the current device from the report service. Each day carries a
 * blocked count and a logged count, and the class exposes them as a numbered table plus two
 * parallel ten-bar chart series. LoadWebDetails rebuilds all three collections on each call from
 * CommonSettings values. The constructor loads 30 days. The LastDay, LastWeek and LastMonth
 * commands reload with 1, 7 or 30 days and then highlight the matching range button. Errors are
 * logged through ErrorAnalytics rather than thrown.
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
    public class DeviceWebReportViewModel : INotifyPropertyChanged
    {
        #region Variables

        /// <summary>
        /// Table rows, each holding a date, a blocked count and a logged count.
        /// </summary>
        private ObservableCollection<ReportData> _webdata;
        /// <summary>
        /// Chart series of LogCount values.
        /// </summary>
        private ObservableCollection<CallGraph> _loggraph;
        /// <summary>
        /// Chart series of BlockedCount values. Both series are filled and padded together, so
        /// after a completed load they hold the same number of entries.
        /// </summary>
        private ObservableCollection<CallGraph> _blockgraph;

        /// <summary>
        /// Text brushes for the range buttons: White when selected, Black otherwise.
        /// </summary>
        Brush _dayforeground;
        Brush _weekforeground;
        Brush _monthforeground;

        /// <summary>
        /// Background brushes for the range buttons: the parsed highlight brush when selected,
        /// Transparent otherwise.
        /// </summary>
        Brush _daybackground;
        Brush _monthbackground;
        Brush _weekbackground;

        #endregion
        #region Properties

        public ObservableCollection<ReportData> WebData
        {
            get
            {
                return this._webdata;
            }
            set
            {
                this._webdata = value;
                this.OnPropertyChanged("WebData");
            }
        }
        public ObservableCollection<CallGraph> LogGraph
        {
            get
            {
                return this._loggraph;
            }
            set
            {
                this._loggraph = value;
                this.OnPropertyChanged("LogGraph");
            }
        }
        public ObservableCollection<CallGraph> BlockGraph
        {
            get
            {
                return this._blockgraph;
            }
            set
            {
                this._blockgraph = value;
                this.OnPropertyChanged("BlockGraph");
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
        /// Loads 30 days first, so Month starts selected. Its background is set on the field, so no
        /// PropertyChanged is raised for it and bindings read it on first access. LoadWebDetails
        /// swallows its own errors, so the commands are still created when the load fails.
        /// </summary>
        public DeviceWebReportViewModel()
        {
            try
            {
                LoadWebDetails(30);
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
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex,"DeviceWebReportViewModel");
            }
        }
        /// <summary>
        /// Reloads 30 days and highlights Month. The load logs its own failures, so the brushes
        /// always update.
        /// </summary>
        void OnLastMonth(object obj)
        {
            try
            {
                LoadWebDetails(30);
                MonthBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex,"OnLastMonthInDeviceWebReportViewModel");
            }
        }
        /// <summary>
        /// Same steps with a 7-day range and Week highlighted.
        /// </summary>
        void OnLastWeek(object obj)
        {
            try
            {
                LoadWebDetails(7);
                WeekBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex,"OnLastWeekInDeviceWebReportViewModel");
            }
        }
        /// <summary>
        /// Same steps with a 1-day range and Day highlighted.
        /// </summary>
        void OnLastDay(object obj)
        {
            try
            {
                LoadWebDetails(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex,"OnLastDayInDeviceWebReportViewModel");
            }
        }
        /// <summary>
        /// Replaces all three collections before the user check, so a userID of zero or less shows
        /// empty lists and sends no request. The blocking GET passes the day count as Range.
        /// </summary>
        public void LoadWebDetails(int days)
        {
            try
            {
                var reportToken = CommonSettings.Reporttocken;
                var username = CommonSettings.userInfo.username;
                var userID = CommonSettings.userInfo.userID;
                var DeviceName = CommonSettings.DeviceId;
                WebData = new ObservableCollection<ReportData>();
                BlockGraph = new ObservableCollection<CallGraph>();
                LogGraph = new ObservableCollection<CallGraph>();
                if (userID > 0)
                {
                    string BaseURI = CommonSettings.ReportBaseURI;
                    string API = "SitesPerDay";
                    var appName = CommonSettings.ApplicationName;
                    var ApiKey = CommonSettings.ApiKey;
                    HttpWebRequest requestReport = (HttpWebRequest)WebRequest.Create(BaseURI + API + "?appname=" + appName + "&apikey=" + ApiKey + "&Userid=" + userID + "&Range=" + days + "&Device=" + DeviceName);
                    // Waits for the reply. A network failure or error status throws and is logged
                    // by the catch, leaving any rows added so far.
                    HttpWebResponse responseReport = (HttpWebResponse)requestReport.GetResponse();
                    StreamReader sr = new StreamReader(responseReport.GetResponseStream());
                    string results = sr.ReadToEnd();
                    JavaScriptSerializer ser = new JavaScriptSerializer();
                    List<ReportData> reportData = new List<ReportData>();
                    // A JSON null yields null here, which skips the table but still receives ten
                    // padded bars in each series below.
                    reportData = ser.Deserialize<List<ReportData>>(results);
                    if (reportData != null)
                    {
                        int rowCount = reportData.Count;
                        // An empty array gives one table row whose SINumber holds the localized
                        // no-record text, with the date and both counts blank.
                        if (rowCount == 0)
                        {
                            ReportData placeholderRow = new ReportData();
                            placeholderRow.SINumber = LorroRen.Resources.No_record_found;
                            placeholderRow.BlockedCount = "";
                            placeholderRow.LogCount = "";
                            placeholderRow.LogDate = "";
                            WebData.Add(placeholderRow);
                        }
                        else
                        {
                            for (var i = 0; i < rowCount; i++)
                            {
                                ReportData webdata = new ReportData();
                                int ii = i + 1;
                                // SINumber is the 1-based position of the day in the reply, so
                                // index 0 becomes "1".
                                webdata.SINumber = ii.ToString();
                                webdata.BlockedCount = reportData[i].BlockedCount;
                                webdata.LogCount = reportData[i].LogCount;
                                // Keeps the first ten characters of the service's date string. A
                                // shorter value throws and ends the load through the catch.
                                webdata.LogDate = reportData[i].LogDate.Substring(0, 10);
                                WebData.Add(webdata);
                                // Only the first ten days reach the charts, so 20 returned days
                                // give 20 table rows but 10 bars per series.
                                if (i < 10)
                                {
                                    var b = new CallGraph();
                                    b.Date = reportData[i].LogDate.Substring(0, 10);
                                    // Convert.ToInt32 maps a null string to 0 and throws on empty
                                    // or non-numeric text.
                                    b.Count = Convert.ToInt32(reportData[i].BlockedCount);
                                    BlockGraph.Add(b);
                                    var g = new CallGraph();
                                    g.Date = reportData[i].LogDate.Substring(0, 10);
                                    g.Count = Convert.ToInt32(reportData[i].LogCount);
                                    LogGraph.Add(g);
                                }
                            }
                        }
                    }
                    // Starts from BlockGraph.Count and adds one blank entry to each series per
                    // pass, which is valid because both series grow in lockstep. For example, 6
                    // returned days add 4 blanks to each, and an empty or null reply adds 10.
                    for (var i = BlockGraph.Count; i < 10; i++)
                    {
                        var b = new CallGraph();
                        b.Date = "         ";
                        b.Count = 0;
                        BlockGraph.Add(b);
                        var g = new CallGraph();
                        g.Date = "        ";
                        g.Count = 0;
                        LogGraph.Add(g);
                    }
                }
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex,"LoadWebDetailsInDeviceWebReportViewModel");
            }
        }
        #endregion
        #region INotifyPropertyChanged implementation

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Invokes PropertyChanged only when a handler is subscribed. The setters call it on every
        /// assignment, even for unchanged values.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Notifies under the caller's member name only when object.Equals sees a different value,
        /// and returns true in that case.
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
