/*
 * Builds the blocked-apps report. On construction, and whenever the LastDay, LastWeek or LastMonth
 * command runs, LoadTopAppBlockList requests the Top10AppsBlocked report for a 1, 7 or 30 day
 * range. It deserializes the JSON reply into Model.Application items and fills two bound
 * collections: a numbered table (AppList) and graph bars (AppGraphList). Each command handler
 * reloads first, then recolors the three range selectors so the chosen one gets the highlight
 * brush and white text. Both collections are replaced with new instances on every load, and
 * failures are passed to ErrorAnalytics instead of being thrown.
 */
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using LorroRen.Common;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Windows.Media;

namespace BeldaZo.ViewModel.Report
{
    /// <summary>
    /// Report View Model Class
    /// </summary>
    public class TopAppBlockedViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Table rows for the view. A new collection is assigned through the property on each load,
        /// and LoadTopAppBlockList then adds rows through this field.
        /// </summary>
        ObservableCollection<Model.Application> _appList = null;
        /// <summary>
        /// Text (foreground) and fill (background) brushes for the Day, Week and Month range
        /// selectors. Each command handler sets all six, so only the selected range carries the
        /// highlight fill and white text.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;

        public ObservableCollection<Model.Application> AppList
        {
            get { return _appList; }
            set { _appList = value; OnPropertyChanged(nameof(AppList)); }
        }

        ObservableCollection<AppGraph> _appGraphlist = null;
        /// <summary>
        /// Graph bars, one per returned app plus blank padding up to ten. This setter raises no
        /// change notification, so LoadTopAppBlockList raises it itself once the list is complete.
        /// </summary>
        public ObservableCollection<AppGraph> AppGraphList
        {
            get { return _appGraphlist; }
            set { _appGraphlist = value; }
        }

        /// <summary>
        /// One bar of the graph: the shortened app name and its count as an integer.
        /// </summary>
        public class AppGraph
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }

        public Brush DayForeGround
        {
            set { _dayforeground = value; OnPropertyChanged(nameof(DayForeGround)); }
            get { return _dayforeground; }
        }


        public Brush WeekForeGround
        {
            set { _weekforeground = value; OnPropertyChanged(nameof(WeekForeGround)); }
            get { return _weekforeground; }
        }


        public Brush MonthForeGround
        {
            set { _monthforeground = value; OnPropertyChanged(nameof(MonthForeGround)); }
            get { return _monthforeground; }
        }

        public Brush DayBackground
        {
            set { _daybackground = value; OnPropertyChanged(nameof(DayBackground)); }
            get { return _daybackground; }
        }

        public Brush MonthBackground
        {
            set { _monthbackground = value; OnPropertyChanged(nameof(MonthBackground)); }
            get { return _monthbackground; }
        }

        public Brush WeekBackground
        {
            set { _weekbackground = value; OnPropertyChanged(nameof(WeekBackground)); }
            get { return _weekbackground; }
        }
        /// <summary>
        /// Commands bound to the range selectors; their parameter is ignored by the handlers.
        /// </summary>
        public RelayCommand<Object> LastDay { get; set; }
        public RelayCommand<Object> LastWeek { get; set; }
        public RelayCommand<Object> LastMonth { get; set; }

        /// <summary>
        /// Starts on the 30-day range. The month fill is written to the field directly, so no
        /// notification is raised for it, and the week and day fills stay null until a command sets
        /// them.
        /// </summary>
        public TopAppBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);
                _monthbackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                // Loads synchronously, so constructing the view model waits for the web request to
                // finish.
                LoadTopAppBlockList(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopAppBlockedViewModel");
            }
        }

        /// <summary>
        /// Reloads for 30 days, then moves the highlight to Month. LoadTopAppBlockList catches its
        /// own errors, so the brushes are updated even when the load fails.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadTopAppBlockList(30);
                MonthBackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopAppBlockedViewModel");
            }
        }

        /// <summary>
        /// Reloads for 7 days, then highlights Week and resets Month and Day to transparent fill
        /// with black text.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopAppBlockList(7);
                WeekBackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopAppBlockedViewModel");
            }
        }

        /// <summary>
        /// Reloads for 1 day, then highlights Day and resets Week and Month to transparent fill
        /// with black text.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopAppBlockList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopAppBlockedViewModel");
            }
        }
        /// <summary>
        /// Returns the text after the last '.' by repeatedly dropping everything up to and
        /// including the first dot, e.g. "a.b.c" → "b.c" → "c". A name without a dot comes back
        /// unchanged, a name ending in '.' yields an empty string, and a null name throws inside
        /// the try and yields string.Empty.
        /// </summary>
        public string splitstring(string name)
        {
            try
            {
                var strToken = name;
                while (strToken.Contains('.'))
                {
                    int pos = strToken.IndexOf('.');
                    strToken = strToken.Substring(pos + 1);
                }
                return strToken;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "splitstringInTopAppBlockedViewModel");
                return string.Empty;
            }
        }
        /// <summary>
        /// Load Top Apps Blocked List.
        /// </summary>
        /// <param name="days">Days</param>
        public void LoadTopAppBlockList(int days)
        {
            try
            {
                // Requires CommonSettings.userInfo to be set; if it is null this read throws and
                // the catch below logs it, leaving the lists as they were.
                var username = BeldaZo.Common.CommonSettings.userInfo.username;
                var userId = BeldaZo.Common.CommonSettings.userInfo.userID;
                // New collections are assigned before any request, so a failed or skipped load
                // leaves both lists empty instead of still showing the previous range.
                AppList = new ObservableCollection<Model.Application>();
                AppGraphList = new ObservableCollection<AppGraph>();
                // With a user id of zero or less no request is made, but the padding below still
                // runs and fills the graph with ten blank bars.
                if (userId > 0)
                {
                    string baseuri = CommonSettings.ReportBaseURI;
                    string servicename = "Top10AppsBlocked";
                    string applicationname = CommonSettings.ApplicationName;
                    string apikey = CommonSettings.ApiKey;
                    // The days value (1, 7 or 30 from the handlers) is sent as Range, and Device
                    // is sent empty.
                    HttpWebRequest wr = (HttpWebRequest)WebRequest.Create(baseuri + servicename + "?appname=" + applicationname + "&apikey=" + apikey + "&Userid=" + userId + "&Range=" + days + "&Device=" + "");
                    // Blocking call. An HTTP error status or network failure throws here and jumps
                    // to the catch, which skips the padding and the AppGraphList notification.
                    HttpWebResponse response = (HttpWebResponse)wr.GetResponse();
                    StreamReader reader = new StreamReader(response.GetResponseStream());
                    string results = reader.ReadToEnd();
                    JavaScriptSerializer serializer = new JavaScriptSerializer();

                    List<Model.Application> obj = new List<Model.Application>();
                    // The reply is expected to be a JSON array of objects carrying AppName and
                    // Count. If it deserializes to null, no rows are added and only the padding
                    // runs.
                    obj = serializer.Deserialize<List<Model.Application>>(results);
                    if (obj != null)
                    {
                        var count = obj.Count;
                        // An empty report becomes a single table row whose serial column holds the
                        // localized no-record text. No bars are added, so the padding produces ten
                        // blank bars.
                        if (count == 0)
                        {
                            Model.Application app = new Model.Application();
                            app.SINumber = LorroRen.Resources.No_record_found;
                            app.AppName = "";
                            app.Count = "";
                            AppList.Add(app);
                        }
                        else
                        {
                            // Rows keep the server's order and are numbered from 1; e.g. three
                            // apps get SINumber "1", "2" and "3".
                            for (int i = 0; i < count; i++)
                            {
                                Model.Application app = new Model.Application();
                                AppGraph appgraph = new AppGraph();
                                int sno = i + 1;
                                app.SINumber = sno.ToString();
                                app.AppName = obj[i].AppName;

                                appgraph.Name = obj[i].AppName;
                                // The bar shows only the last dot-separated segment of the name,
                                // while the table row keeps the full name.
                                appgraph.Name = splitstring(appgraph.Name);
                                app.Count = obj[i].Count;
                                // Count arrives as text. A null string converts to 0, while
                                // non-numeric text throws, ending the load with the rows added so
                                // far and no padding.
                                appgraph.Count = Convert.ToInt32(obj[i].Count);
                                _appList.Add(app);
                                _appGraphlist.Add(appgraph);
                            }
                        }
                    }

                }

                if (AppGraphList != null)
                {
                    // Pads the graph to at least ten bars with blank names and zero counts; e.g. 3
                    // apps get 7 blanks, while 12 apps get none.
                    for (int i = AppGraphList.Count; i < 10; i++)
                    {
                        AppGraph appgraph = new AppGraph();
                        appgraph.Name = "        ";
                        appgraph.Count = 0;
                        AppGraphList.Add(appgraph);
                    }
                    // Needed because the AppGraphList setter does not notify; it is raised after
                    // padding so the graph receives the finished list.
                    OnPropertyChanged(nameof(AppGraphList));
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopAppBlockListInTopAppBlockedViewModel");
            }
        }



        /// <summary>
        /// Property Changed Event Handle
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Property Changed Event
        /// </summary>
        /// <param name="propertyName"></param>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// On PropertyChanged
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="storage"></param>
        /// <param name="value"></param>
        /// <param name="propertyName"></param>
        /// <returns></returns>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            // Returns false and raises nothing when Object.Equals finds the values equal;
            // otherwise it stores the value and notifies under the calling member's name.
            if (Object.Equals(storage, value)) return false;
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}
