/*
 * Builds the most-used-apps report. On construction, and whenever the LastDay, LastWeek or
 * LastMonth command runs, LoadTopAppList requests the Top10AppsUsed report for a 1, 7 or 30 day
 * range. It deserializes the JSON reply into Model.Application items and fills a numbered table
 * (AppList) and graph bars (AppGraphList). Each handler reloads first and then recolors the range
 * selectors so the chosen one gets the highlight fill and white text. Unlike the blocked-apps
 * report, the graph is not padded, and it becomes null when the report is empty. Errors are logged
 * through ErrorAnalytics rather than thrown.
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
    public class TopAppUsageViewModel : INotifyPropertyChanged
    {

        /// <summary>
        /// Graph bars, one per returned app and never padded. The list is set to null for an empty
        /// report, so anything bound to it must handle a null list.
        /// </summary>
        ObservableCollection<AppGraph> _appGraphlist = null;
        public ObservableCollection<AppGraph> AppGraphList
        {
            get { return _appGraphlist; }
            set { _appGraphlist = value; OnPropertyChanged(nameof(AppGraphList)); }
        }

        /// <summary>
        /// Table rows for the view; a new collection is assigned on every load.
        /// </summary>
        private ObservableCollection<Model.Application> _appList = null;
        public ObservableCollection<Model.Application> AppList
        {
            get { return _appList; }
            set { _appList = value; OnPropertyChanged(nameof(AppList)); }
        }


        /// <summary>
        /// One bar of the graph: the shortened app name and its count as an integer.
        /// </summary>
        public class AppGraph
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }

        /// <summary>
        /// Text and fill brushes for the Day, Week and Month range selectors. Each command handler
        /// sets all six so that only one range is highlighted.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;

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
        /// Commands bound to the range selectors; their parameter is ignored.
        /// </summary>
        public RelayCommand<Object> LastDay { get; set; }
        public RelayCommand<Object> LastWeek { get; set; }
        public RelayCommand<Object> LastMonth { get; set; }

        /// <summary>
        /// Starts on the 30-day range. The month fill goes straight into its field without
        /// notification, and the week and day fills stay null until a command runs.
        /// </summary>
        public TopAppUsageViewModel()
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
                // Loads synchronously, so construction waits for the web request.
                LoadTopAppList(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopAppUsageViewModel");
            }
        }

        /// <summary>
        /// Reloads for 30 days, then highlights Month. LoadTopAppList catches its own errors, so
        /// the brushes still change when the load fails.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadTopAppList(30);
                MonthBackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopAppUsageViewModel");
            }
        }

        /// <summary>
        /// Keeps only the text after the last '.', e.g. "a.b.c" → "b.c" → "c". A name without a dot
        /// is returned unchanged, a name ending in '.' yields an empty string, and a null name is
        /// caught and yields string.Empty.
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "splitstringInTopAppUsageViewModel");
                return string.Empty;
            }
        }

        /// <summary>
        /// Reloads for 7 days, then highlights Week and resets the other two selectors to
        /// transparent fill with black text.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopAppList(7);
                WeekBackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopAppUsageViewModel");
            }
        }

        /// <summary>
        /// Reloads for 1 day, then highlights Day and resets Week and Month.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopAppList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopAppUsageViewModel");
            }
        }

        /// <summary>
        /// Load Top Apps Used List.
        /// </summary>
        /// <param name="days">Days</param>
        public void LoadTopAppList(int days)
        {
            try
            {
                var username = BeldaZo.Common.CommonSettings.userInfo.username;
                // Requires CommonSettings.userInfo to be set; if it is null this read throws and
                // is logged by the catch.
                var userId = BeldaZo.Common.CommonSettings.userInfo.userID;
                // Both lists are replaced before the request, so a skipped or failed load shows
                // empty lists instead of the previous range.
                AppGraphList = new ObservableCollection<AppGraph>();
                AppList = new ObservableCollection<Model.Application>();
                // With a user id of zero or less no request is made and both lists stay empty;
                // this report adds no padding bars.
                if (userId > 0)
                {
                    string baseuri = CommonSettings.ReportBaseURI;
                    string servicename = "Top10AppsUsed";
                    string applicationname = CommonSettings.ApplicationName;
                    string apikey = CommonSettings.ApiKey;
                    // The days value (1, 7 or 30) is sent as Range, and Device is sent empty.
                    HttpWebRequest wr = (HttpWebRequest)WebRequest.Create(baseuri + servicename + "?appname=" + applicationname + "&apikey=" + apikey + "&Userid=" + userId + "&Range=" + days + "&Device=" + "");
                    // Blocking call. An HTTP error status or network failure throws here and goes
                    // to the catch, which skips the final notification.
                    HttpWebResponse response = (HttpWebResponse)wr.GetResponse();
                    StreamReader reader = new StreamReader(response.GetResponseStream());
                    string results = reader.ReadToEnd();
                    JavaScriptSerializer serializer = new JavaScriptSerializer();

                    List<Model.Application> obj = serializer.Deserialize<List<Model.Application>>(results);
                    // When deserialization gives null, no rows are added and both lists stay
                    // empty.
                    if (obj != null)
                    {
                        var count = obj.Count;
                        if (count == 0)
                        {
                            Model.Application app = new Model.Application();
                            app.SINumber = LorroRen.Resources.No_record_found;
                            app.AppName = "";
                            app.Count = "";
                            AppList.Add(app);
                            // For an empty report the table gets a placeholder row with the
                            // localized no-record text, while the graph list is set to null; the
                            // setter notifies right away.
                            AppGraphList = null;
                        }
                        else
                        {
                            // Rows keep the server's order and are numbered from 1, so the third
                            // app gets SINumber "3".
                            for (int i = 0; i < count; i++)
                            {
                                Model.Application app = new Model.Application();
                                AppGraph appgraph = new AppGraph();
                                int sno = i + 1;
                                app.SINumber = sno.ToString();
                                app.AppName = obj[i].AppName;

                                appgraph.Name = obj[i].AppName;
                                // Removes every occurrence of "com." anywhere in the name before
                                // splitstring keeps the last segment; e.g. "com.a.b" → "a.b" →
                                // "b". The table still shows the full name.
                                appgraph.Name = appgraph.Name.Replace("com.", string.Empty);
                                appgraph.Name = splitstring(appgraph.Name);
                                app.Count = obj[i].Count;
                                // Count arrives as text. A null string converts to 0, while
                                // non-numeric text throws, ending the load with the rows added so
                                // far.
                                appgraph.Count = Convert.ToInt32(obj[i].Count);
                                AppList.Add(app);
                                AppGraphList.Add(appgraph);
                            }
                        }

                    }

                }

                // Raises the AppGraphList notification again once the bars are filled. This also
                // runs when the list is null or was never filled because no user id was set.
                OnPropertyChanged(nameof(AppGraphList));
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopAppListInTopAppUsageViewModel");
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
