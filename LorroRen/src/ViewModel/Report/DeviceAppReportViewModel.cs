/*
 * Fetches per-day app activity counts for the current device and presents them as a table plus two
 * parallel chart series of blocked and logged counts. The 1, 7 and 30 day commands each reload the
 * data and then set the button brushes so only the chosen range looks selected. LoadAppDetails
 * replaces the three collections through notifying setters, keeps up to ten dated points per chart
 * and pads short charts with blank points. The call to the server is synchronous, and exceptions
 * are logged instead of propagated.
 */
using BeldaZo.Common;
using BeldaZo.Model;
using LorroRen;
using LorroRen.Common;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Net;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Media;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceAppReportViewModel : INotifyPropertyChanged
    {
        #region class variable
        /// <summary>
        /// Backing field for AppData, the table rows, which is one row per returned day or a single
        /// placeholder row.
        /// </summary>
        private ObservableCollection<ReportData> _Appata;
        /// <summary>
        /// Logged-count series, filled in step with _blockgraph so both charts line up point for
        /// point.
        /// </summary>
        private ObservableCollection<CallGraph> _loggraph;
        private ObservableCollection<CallGraph> _blockgraph;
        /// <summary>
        /// Brushes for the three range buttons; the selected one gets white text on the highlight
        /// colour.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;
        #endregion

        #region public property
        /// <summary>
        /// Each setter replaces the whole collection and notifies, which is how LoadAppDetails
        /// pushes a reload to the view.
        /// </summary>
        public ObservableCollection<ReportData> AppData
        { get { return _Appata; } set { _Appata = value; OnPropertyChanged("AppData"); } }
        public ObservableCollection<CallGraph> LogGraph
        { get { return _loggraph; } set { _loggraph = value; OnPropertyChanged("LogGraph"); } }
        public ObservableCollection<CallGraph> BlockGraph
        { get { return _blockgraph; } set { _blockgraph = value; OnPropertyChanged("BlockGraph"); } }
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

        #endregion

        #region relay command
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }
        #endregion

        #region AdminDeviceReportViewModel
        /// <summary>
        /// Loads 30 days before creating the commands; LoadAppDetails handles its own errors, so
        /// the commands are still created if it fails.
        /// </summary>
        public DeviceAppReportViewModel()
        {
            try
            {
                LoadAppDetails(30);

                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);

                // Set on the field with no notification; the week and day backgrounds stay null
                // until a range is chosen.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "DeviceAppReportViewModel");
            }
        }

        /// <summary>
        /// Reloads 30 days and highlights the month button.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                // Runs before the brush updates; since LoadAppDetails swallows its errors, the
                // highlight changes regardless of the load result.
                LoadAppDetails(30);

                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "OnLastMonthInDeviceAppReportViewModel");
            }
        }

        /// <summary>
        /// Reloads 7 days and highlights the week button.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadAppDetails(7);

                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "OnLastWeekInDeviceAppReportViewModel");
            }
        }

        /// <summary>
        /// Reloads 1 day and highlights the day button.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadAppDetails(1);

                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "OnLastDayInDeviceAppReportViewModel");
            }
        }

        /// <summary>
        /// Requests per-day app counts for the current device over the last days days and rebuilds
        /// AppData, BlockGraph and LogGraph.
        /// </summary>
        public void LoadAppDetails(int days)
        {
            try
            {
                {
                    string token = CommonSettings.Reporttocken;
                    string username = CommonSettings.userInfo.username;
                    int userID = CommonSettings.userInfo.userID;
                    // The collections are cleared first, so a user ID of 0 or less or a null
                    // response leaves them empty.
                    AppData = new ObservableCollection<ReportData>();
                    string selectedDevice = CommonSettings.DeviceId;
                    BlockGraph = new ObservableCollection<CallGraph>();
                    LogGraph = new ObservableCollection<CallGraph>();
                    if (userID > 0)
                    {
                        string URI = CommonSettings.ReportBaseURI;
                        string functionname = "AppsPerDay";

                        #region CF72
                        // Sends the selected device ID and the day range, with the values joined
                        // into the URL as they are.
                        var request = (HttpWebRequest)System.Net.WebRequest.Create(URI + functionname + "?appname=" + CommonSettings.ApplicationName + "&apikey=" + CommonSettings.ApiKey + "&Userid=" + userID + "&Range=" + days + "&Device=" + selectedDevice);
                        // Blocks the calling thread until the response arrives; failures are
                        // caught below.
                        var response = request.GetResponse();
                        string responseText = new System.IO.StreamReader(response.GetResponseStream()).ReadToEnd();

                        System.Web.Script.Serialization.JavaScriptSerializer ser = new System.Web.Script.Serialization.JavaScriptSerializer();
                        // Yields null for a JSON null body; in that case no rows are built and no
                        // padding is added.
                        List<ReportData> appBlockList = ser.Deserialize<List<ReportData>>(responseText);
                        #endregion

                        if (appBlockList != null)
                        {
                            int count = appBlockList.Count;
                            // No records gives a single placeholder row carrying the localized
                            // no-record text.
                            if (count == 0)
                            {
                                ReportData list = new ReportData();
                                list.SINumber = Resources.No_record_found;
                                list.BlockedCount = "";
                                list.LogCount = "";
                                list.LogDate = "";
                                AppData.Add(list);
                            }
                            else
                            {
                                for (int i = 0; i < count; i++)
                                {
                                    // Table numbering starts at 1, so index 0 is shown as "1".
                                    int isnumber = i + 1;

                                    ReportData list = new ReportData();
                                    list.SINumber = isnumber.ToString();
                                    list.BlockedCount = appBlockList[i].BlockedCount;
                                    list.LogCount = appBlockList[i].LogCount;
                                    // Takes the first 10 characters of LogDate; a shorter value
                                    // throws and ends the load with only the earlier rows present.
                                    list.LogDate = appBlockList[i].LogDate.Substring(0, 10);
                                    AppData.Add(list);
                                    // The charts take only the first ten records; 12 records give
                                    // 12 table rows but 10 points per graph.
                                    if (i < 10)
                                    {
                                        CallGraph log = new CallGraph();
                                        log.Date = appBlockList[i].LogDate.Substring(0, 10);
                                        // Convert.ToInt32 maps a null string to 0 and throws on
                                        // text that is not a number.
                                        log.Count = Convert.ToInt32(appBlockList[i].BlockedCount);
                                        BlockGraph.Add(log);

                                        CallGraph list1 = new CallGraph();
                                        list1.Date = appBlockList[i].LogDate.Substring(0, 10);
                                        list1.Count = Convert.ToInt32(appBlockList[i].LogCount);
                                        LogGraph.Add(list1);
                                    }
                                }
                            }
                            // Unlike the table, padding runs only when the response was not null;
                            // 2 records add 8 blank zero points to each graph.
                            for (int i = BlockGraph.Count; i < 10; i++)
                            {
                                CallGraph log = new CallGraph();
                                log.Date = "         ";
                                log.Count = 0;
                                BlockGraph.Add(log);

                                CallGraph list1 = new CallGraph();
                                list1.Date = "        ";
                                list1.Count = 0;
                                LogGraph.Add(list1);
                            }
                        }

                    }
                }
            }
            catch (Exception e)
            {
                // Only logs; the collections keep whatever was added before the exception.
                ErrorAnalytics.ErrorLogAnalytics(e, "LoadAppDetailsInDeviceAppReportViewModel");
            }
        }
        #endregion


        #region property changed
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Notifies only when a handler is subscribed.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Returns false without notifying when object.Equals reports no change; otherwise stores,
        /// notifies under the caller's name and returns true.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value,
            [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value))
                return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        #endregion property changed

    }
}
