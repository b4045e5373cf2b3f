/*
 * Backs an admin report screen that shows a table of per-day blocked and logged counts and two
 * ten-point charts, for a range of one, seven or thirty days. LoadAppDetails asks the report
 * service for the chosen range and rebuilds AppData, BlockGraph and LogGraph, then pads both
 * charts to ten entries. Each of the three relay commands reloads with its own range and then
 * repaints the range buttons. The chosen button gets the highlight background and white text, and
 * the other two get transparent backgrounds and black text. The constructor loads the thirty-day
 * range first, so the month button starts highlighted. Failures in loading, in the constructor and
 * in the commands are logged through ErrorAnalytics rather than thrown.
 */
namespace BeldaZo.ViewModel.Report
{
    using GalaSoft.MvvmLight.Command;
    using BeldaZo.Common;
    using BeldaZo.Model;
    using LorroRen.Common;
    using LorroRen.Model;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.IO;
    using System.Net;
    using System.Web.Script.Serialization;
    using System.Windows;
    using System.Windows.Media;
    using Application = System.Windows.Application;

    public class AdminAppReportViewModel : System.ComponentModel.INotifyPropertyChanged
    {
        /// <summary>
        /// Table rows. Every load replaces this with a new collection, and the setter raises
        /// AppData so bindings switch to the new instance.
        /// </summary>
        private ObservableCollection<BeldaZo.Model.ReportData> _Appata;       
        /// <summary>
        /// Logged-count chart series: at most ten real points, padded with blank zero points up to
        /// ten.
        /// </summary>
        private ObservableCollection<CallGraph> _loggraph;
        /// <summary>
        /// Blocked-count chart series, built in step with LogGraph so both always hold the same
        /// number of points.
        /// </summary>
        private ObservableCollection<CallGraph> _blockgraph;
        /// <summary>
        /// Brushes for the day, week and month buttons. After any command runs, exactly one range
        /// has the highlight background and a white foreground.
        /// </summary>
        private Brush _dayforeground, _weekforeground, _monthforeground, _daybackground,_monthbackground, _weekbackground;

        public ObservableCollection<BeldaZo.Model.ReportData> AppData
        {
            get { return _Appata; }
            set
            {
                _Appata = value;
                OnPropertyChanged("AppData");
            }

        }

        public ObservableCollection<CallGraph> LogGraph
        {
            get { return _loggraph; }
            set
            {
                _loggraph = value;
                OnPropertyChanged("LogGraph");
            }
        }

        public ObservableCollection<CallGraph> BlockGraph
        {
            get { return _blockgraph; }
            set
            {
                _blockgraph = value;
                OnPropertyChanged("BlockGraph");
            }
        }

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
        /// Bound to the range buttons. The handlers ignore the command parameter.
        /// </summary>
        public RelayCommand<object> LastDay { get; set; }

        public RelayCommand<object> LastWeek { get; set; }

        public RelayCommand<object> LastMonth { get; set; }

        /// <summary>
        /// Starts on the thirty-day range and gives the month button the highlight brushes to
        /// match.
        /// </summary>
        public AdminAppReportViewModel()
        {
            try
            {
                this.LoadAppDetails(30);

                this.LastDay = new RelayCommand<object>(OnLastDay);
                this.LastWeek = new RelayCommand<object>(OnLastWeek);
                this.LastMonth = new RelayCommand<object>(OnLastMonth);

                // This is written to the field, not the property, so no change event is raised. No
                // handler can be subscribed while the constructor is still running, so the first
                // binding read sees the value anyway. The day and week backgrounds stay null until
                // a command runs.
                this._monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                this.MonthForeGround = Brushes.White;
                this.WeekForeGround = Brushes.Black;
                this.DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "AdminAppReportViewModel");

            }
        }

        /// <summary>
        /// Reloads thirty days of data, then moves the highlight to the month button.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadAppDetails(30);
                                
                // LoadAppDetails catches and logs its own failures and returns normally, so the
                // brushes are updated even when the reload fails.
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;

                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInAdminAppReportViewModel");
            }
        }

        /// <summary>
        /// Reloads seven days of data, then moves the highlight to the week button.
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
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInAdminAppReportViewModel");
            }
        }

        /// <summary>
        /// Reloads one day of data, then moves the highlight to the day button.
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
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInAdminAppReportViewModel");
            }
        }

        /// <summary>
        /// Fetches the report for the last days days and rebuilds the table and both charts. The
        /// request goes to ReportBaseURI plus AppsPerDay, with the application name, API key, user
        /// id and range in the query and an empty Device value. The body is read whole and parsed
        /// as a JSON list of ReportData. The call is synchronous, so the caller waits on the
        /// network.
        /// </summary>
        public void LoadAppDetails(int days)
        {
            try
            {
                int userId = CommonSettings.userInfo.userID;                
                // The three collections are replaced before the user check. A userID of zero or
                // less, or any failure, therefore leaves an empty table and empty charts rather
                // than the previous range's data.
                AppData = new ObservableCollection< ReportData>();
                BlockGraph = new ObservableCollection<CallGraph>();
                LogGraph = new ObservableCollection<CallGraph>();

                if (userId > 0)
                {
                    string apiUrl = CommonSettings.ReportBaseURI;
                    string restUrl = "AppsPerDay";
                    string strAppName = CommonSettings.ApplicationName;
                    string apiKey = CommonSettings.ApiKey;
                    WebRequest request1 = WebRequest.Create(apiUrl + restUrl + "?appname=" + strAppName + "&apikey=" + apiKey + "&Userid=" + userId + "&Range=" + days + "&Device=");
                    WebResponse response1 = request1.GetResponse();
                    var stream1 = new StreamReader(response1.GetResponseStream()).ReadToEnd();

                    JavaScriptSerializer json_serializer = new JavaScriptSerializer();
                    List<ReportData> objLogReturnUsers = json_serializer.Deserialize<List<ReportData>>(stream1);

                    // If the body deserializes to null, nothing is added and the charts are not
                    // padded either.
                    if (objLogReturnUsers != null)
                    {
                        int objLogReturnUser = objLogReturnUsers.Count;

                        // An empty list produces a single placeholder row: its serial column
                        // carries the no-record text and its other columns are empty strings.
                        if (objLogReturnUser == 0)
                        {
                            ReportData obj = new ReportData();
                            obj.SINumber = LorroRen.Resources.No_record_found;
                            obj.BlockedCount = "";
                            obj.LogCount = "";
                            obj.LogDate = "";

                            // Dispatcher.Invoke is synchronous and runs the add on the UI thread,
                            // where collections bound to WPF controls are changed.
                            Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal,
                                            new Action(() => AppData.Add(obj)));

                        }
                        else
                        {
                            for (int i = 0; i < objLogReturnUser; ++i)
                            {

                                ReportData obj = new ReportData();
                                // Serial numbers are 1-based, so the third returned row shows "3".
                                obj.SINumber = (i + 1).ToString();
                                obj.BlockedCount = objLogReturnUsers[i].BlockedCount;
                                obj.LogCount = objLogReturnUsers[i].LogCount;
                                // Keeps the first ten characters of LogDate, the date part. A
                                // LogDate shorter than ten characters throws; the catch logs it,
                                // and any rows already added stay on screen.
                                obj.LogDate = objLogReturnUsers[i].LogDate.Substring(0, 10);

                                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal,
                                               new Action(() => AppData.Add(obj)));

                                // Only the first ten rows feed the charts. With 15 returned rows,
                                // the table shows 15 and each chart shows 10.
                                if (i < 10)
                                {
                                    CallGraph log1 = new CallGraph();
                                    log1.Date = objLogReturnUsers[i].LogDate.Substring(0, 10);
                                    // Counts arrive as strings. Convert.ToInt32 yields 0 for null
                                    // and throws on non-numeric text.
                                    log1.Count = Convert.ToInt32(objLogReturnUsers[i].BlockedCount);
                                    Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal,
                                                    new Action(() => BlockGraph.Add(log1)));

                                    CallGraph log2 = new CallGraph();
                                    log2.Date = objLogReturnUsers[i].LogDate.Substring(0, 10);
                                    log2.Count = Convert.ToInt32(objLogReturnUsers[i].LogCount);
                                    Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal,
                                                    new Action(() => LogGraph.Add(log2)));

                                }
                            }
                        }

                        // Pads both charts to ten points with whitespace dates and zero counts.
                        // With 4 returned rows BlockGraph holds 4, so six pairs are added; an
                        // empty list gets ten; ten or more rows get none. The loop checks only
                        // BlockGraph, which works because both series always grow together. These
                        // adds go straight to the collections, not through the Dispatcher.
                        for (int i = BlockGraph.Count; i < 10; i++)
                        {
                            CallGraph blockObj = new CallGraph();
                            blockObj.Date = "         ";
                            blockObj.Count = 0;
                            BlockGraph.Add(blockObj);

                            CallGraph logObj = new CallGraph();
                            logObj.Date = "        ";
                            logObj.Count = 0;
                            LogGraph.Add(logObj);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadAppDetailsInAdminAppReportViewModel");

            }
        }
        /// <summary>
        /// Raised by every property setter in this class with the property's name.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The null check skips raising when nothing is subscribed.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {

            if (this.PropertyChanged != null)
                PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Assigns and notifies only when object.Equals reports a difference, and returns whether a
        /// change happened. CallerMemberName supplies the calling property's name when none is
        /// passed.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value,[System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}
