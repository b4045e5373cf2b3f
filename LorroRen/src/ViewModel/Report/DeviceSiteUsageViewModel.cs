/*
 * Loads the most-used sites on this device over the last 1, 7 or 30 days from a report web service
 * into a numbered table (WebSiteList) and a chart series (SiteGraphList) with shortened labels.
 * Three RelayCommands reload for their range and move the highlight brushes; the constructor does
 * the first 30-day load. LoadTopSiteList clears urls, fetches and parses the service response
 * synchronously, and passes each URL through splitstring. That method checks urls and falls back
 * to the full name when a short label is already taken. The chart gets one bar per site with no
 * padding, and its change event is raised only at the end of a load.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Net;
using System.IO;
using BeldaZo.Model;
using System.Web.Script.Serialization;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceSiteUsageViewModel : INotifyPropertyChanged
    {
        private ObservableCollection<Model.Website> _websiteList = null;
        /// <summary>
        /// Replaced on each load; one item per returned site, in service order, with no filler
        /// bars.
        /// </summary>
        private ObservableCollection<TopSiteUsageViewModel.SiteGraph> _siteGraphlist = null;

        public ObservableCollection<Model.Website> WebSiteList
        {
            get
            {
                return _websiteList;
            }
            set
            {
                _websiteList = value;
                OnPropertyChanged("WebSiteList");
            }
        }

        public ObservableCollection<TopSiteUsageViewModel.SiteGraph> SiteGraphList
        {
            get
            {
                return _siteGraphlist;
            }
            set
            {
                // Raises no PropertyChanged, unlike the other setters; LoadTopSiteList announces
                // the new list itself once it is filled.
                _siteGraphlist = value;
            }
        }
        /// <summary>
        /// The brush setters raise PropertyChanged on every assignment without comparing values.
        /// </summary>
        private Brush _dayforeground;
        public Brush DayForeGround
        {
            get
            {
                return _dayforeground;
            }
            set
            {
                _dayforeground = value;
                OnPropertyChanged("DayForeGround");
            }
        }
        private Brush _weekforeground;
        public Brush WeekForeGround
        {
            get
            {
                return _weekforeground;
            }
            set
            {
                _weekforeground = value;
                OnPropertyChanged("WeekForeGround");
            }
        }
        private Brush _monthforeground;
        public Brush MonthForeGround
        {
            get
            {
                return _monthforeground;
            }
            set
            {
                _monthforeground = value;
                OnPropertyChanged("MonthForeGround");
            }
        }

        private Brush _daybackground;
        public Brush DayBackground
        {
            get
            {
                return _daybackground;
            }
            set
            {
                _daybackground = value;
                OnPropertyChanged("DayBackground");
            }
        }
        private Brush _monthbackground;
        public Brush MonthBackground
        {
            get
            {
                return _monthbackground;
            }
            set
            {
                _monthbackground = value;
                OnPropertyChanged("MonthBackground");
            }
        }
        private Brush _weekbackground;
        public Brush WeekBackground
        {
            get
            {
                return _weekbackground;
            }
            set
            {
                _weekbackground = value;
                OnPropertyChanged("WeekBackground");
            }
        }
        public RelayCommand<Object> LastDay { get; set; }
        public RelayCommand<Object> LastWeek { get; set; }
        public RelayCommand<Object> LastMonth { get; set; }
        /// <summary>
        /// Chart labels already handed out by splitstring since LoadTopSiteList last cleared it.
        /// </summary>
        public List<string> urls = new List<string>();
        /// <summary>
        /// Nothing can subscribe to PropertyChanged until construction returns, so the events from
        /// these setters are not observed.
        /// </summary>
        public DeviceSiteUsageViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);
                // The field is written directly; the day and week background fields stay null
                // until a command runs.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                LoadTopSiteList(30);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceSiteUsageViewModel");
            }
        }
        private void OnLastMonth(object obj)
        {
            try
            {
                // LoadTopSiteList logs its own errors instead of throwing, so the brushes change
                // even if no data arrives; the Week and Day handlers follow the same order.
                LoadTopSiteList(30);
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceSiteUsageViewModel");
            }
        }

        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopSiteList(7);
                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceSiteUsageViewModel");
            }
        }

        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopSiteList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceSiteUsageViewModel");
            }
        }
        /// <summary>
        /// Makes a short chart label from the text before the first dot, after any "www.", e.g.
        /// "www.example.com" gives "example". If that short form is already in urls, the full name
        /// is returned instead, so "example.org" after "example.com" keeps its full name. A name
        /// without a dot is used whole. Each returned label is recorded in urls. A null name is
        /// logged and returns null.
        /// </summary>
        public string splitstring(string name)
        {
            try
            {
                string tempstring = name.Replace("www.", string.Empty);
                if (tempstring.Contains('.'))
                {
                    var len = tempstring.IndexOf('.');
                    tempstring = tempstring.Substring(0, len);
                }
                if (urls.Contains(tempstring))
                {
                    urls.Add(name);
                    return name;

                }
                else
                {
                    urls.Add(tempstring);
                    // First use of this short form; recording it makes later sites with the same
                    // prefix fall back to their full names.
                    return tempstring;
                }
               
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "splitstringInDeviceSiteUsageViewModel");
                return null;
            }
            
        }
        public void LoadTopSiteList(int days)
        {
            try
            {
                var token = BeldaZo.Common.CommonSettings.Reporttocken;
                var userName = BeldaZo.Common.CommonSettings.userInfo.username;
                var userId = BeldaZo.Common.CommonSettings.userInfo.userID;
                var device = BeldaZo.Common.CommonSettings.DeviceId;
                WebSiteList = new ObservableCollection<Website>();
                SiteGraphList = new ObservableCollection<TopSiteUsageViewModel.SiteGraph>();
                // Emptied on every load, so labels depend only on the current response: a site
                // forced to its full name by a clash may get its short label after the next load.
                urls.Clear();
                // Without a positive user ID no request is made and both lists stay empty, since
                // this view adds no padding.
                if (userId > 0)
                {
                    var baseUri = BeldaZo.Common.CommonSettings.ReportBaseURI;
                    var serviceName = "Top10SitesUsed";
                    var appName = BeldaZo.Common.CommonSettings.ApplicationName;
                    var apiKey = BeldaZo.Common.CommonSettings.ApiKey;
                    // With days 1 this produces
                    // "…Top10SitesUsed?appname=…&apikey=…&Userid=…&Range=1&Device=…", assembled by
                    // plain concatenation with no encoding.
                    var requrl = baseUri + serviceName + "?appname=" + appName + "&apikey=" + apiKey + "&Userid=" + userId + "&Range=" + days + "&Device="+device;
                    var httpWebRequest = (HttpWebRequest)WebRequest.Create(requrl);
                    // A blocking call; error statuses and network failures throw and are logged by
                    // the catch below.
                    var response = httpWebRequest.GetResponse();
                    var responseData = new StreamReader(response.GetResponseStream()).ReadToEnd();
                    JavaScriptSerializer jss = new JavaScriptSerializer();

                    // A body of JSON null skips both the rows and the placeholder.
                    var jsonResult = jss.Deserialize<List<Website>>(responseData);
                    if (jsonResult != null)
                    {
                        var resultCount = jsonResult.Count;
                        // The placeholder uses the No_records_found resource and appears only in
                        // the table; the chart stays empty.
                        if (resultCount == 0)
                        {
                            var website = new Model.Website();
                            website.SINumber = LorroRen.Resources.No_records_found;
                            website.URL = "";
                            website.Count = "";
                            WebSiteList.Add(website);
                        }
                        else
                        {
                            for (int i = 0; i < resultCount; i++)
                            {
                                var website = new Model.Website();
                                var webSiteGraph = new TopSiteUsageViewModel.SiteGraph();
                                #region for web site list
                                int SINO = i + 1;
                                website.SINumber = SINO.ToString();
                                webSiteGraph.URL = jsonResult[i].URL;
                                // A null URL makes splitstring log and return null, so the bar
                                // label is null but the loop goes on.
                                webSiteGraph.URL = splitstring(webSiteGraph.URL);
                                website.URL = jsonResult[i].URL;
                                website.Count = jsonResult[i].Count;
                                // A null count converts to 0; a non-numeric one throws, ending the
                                // loop with earlier rows kept and this item in neither list.
                                webSiteGraph.Count = Convert.ToInt32(jsonResult[i].Count);
                                #endregion

                                WebSiteList.Add(website);
                                SiteGraphList.Add(webSiteGraph);

                            }
                        }
                    }
                }
                // If anything above throws this line is skipped, and since the setter raised
                // nothing, bindings keep the SiteGraphList instance they last read.
                OnPropertyChanged("SiteGraphList");
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopSiteListInDeviceSiteUsageViewModel");
            }
        }

        #region Notify Property Changed
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Called with literal names from the setters and once from LoadTopSiteList; nothing is
        /// raised when there are no subscribers.
        /// </summary>
        private void OnPropertyChanged(String propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Stores and notifies only when Object.Equals reports a change, returning whether it did;
        /// CallerMemberName provides the property name.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value,
                           [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            if (Object.Equals(storage, value))
                return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        #endregion
    }
}
