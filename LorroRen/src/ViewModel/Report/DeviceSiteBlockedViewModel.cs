/*
 * Loads the sites blocked most often on this device over the last 1, 7 or 30 days from a report
 * web service. It presents them both as a numbered table (SiteList) and as chart bars
 * (WebsiteGraphList). Three RelayCommands reload the data for their range and then switch the
 * highlight brush to their own foreground/background pair, leaving the other two black on
 * transparent; the constructor does the 30-day load without a command. LoadTopSiteBlockList takes
 * user, device, URL and key values from CommonSettings, makes a blocking HTTP request and pads the
 * chart to 10 bars. The constructor, the handlers and the loader each log their own exceptions and
 * return normally.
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
    public class DeviceSiteBlockedViewModel : INotifyPropertyChanged
    {
        private ObservableCollection<Model.Website> _siteList = null;
        /// <summary>
        /// Holds at least 10 bars after a load that finishes without error: one per returned site
        /// in service order, then blank fillers.
        /// </summary>
        private ObservableCollection<TopSitesBlockedViewModel.WebsiteGraph> _websiteGraphlist = null;

        public ObservableCollection<Model.Website> SiteList
        {
            get
            {
                return _siteList;
            }
            set
            {
                _siteList = value;
                OnPropertyChanged("SiteList");
            }
        }

        public ObservableCollection<TopSitesBlockedViewModel.WebsiteGraph> WebsiteGraphList
        {
            get
            {
                return _websiteGraphlist;
            }
            set
            {
                _websiteGraphlist = value;
                OnPropertyChanged("WebsiteGraphList");
            }
        }
        /// <summary>
        /// None of the brush setters compare values; each assignment raises PropertyChanged.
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
        /// <summary>
        /// The handlers ignore the command parameter; the ranges are fixed at 1, 7 and 30 days.
        /// </summary>
        public RelayCommand<Object> LastDay { get; set; }
        public RelayCommand<Object> LastWeek { get; set; }
        public RelayCommand<Object> LastMonth { get; set; }

        /// <summary>
        /// Handlers cannot subscribe before construction finishes, so the events raised by these
        /// setters have no listeners.
        /// </summary>
        public DeviceSiteBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);
                // Assigned through the field, so no event is raised; the day and week background
                // fields remain null until a command sets them.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                LoadTopSiteBlockList(30);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceSiteBlockedViewModel");
            }
        }
        /// <summary>
        /// Mirrors the Week and Day handlers except for the range and the highlighted brush pair.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                // Errors in the load are caught inside LoadTopSiteBlockList, so the brushes still
                // switch to this range even if the table ends up empty.
                LoadTopSiteBlockList(30);
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceSiteBlockedViewModel");
            }
        }

        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopSiteBlockList(7);
                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceSiteBlockedViewModel");
            }
        }

        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopSiteBlockList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceSiteBlockedViewModel");
            }
        }
        /// <summary>
        /// Network access happens synchronously here; the only ranges the shown callers pass are 1,
        /// 7 and 30.
        /// </summary>
        public void LoadTopSiteBlockList(int days)
        {
            try
            {
                var token = BeldaZo.Common.CommonSettings.Reporttocken;
                var device = BeldaZo.Common.CommonSettings.DeviceId;
                var userName = BeldaZo.Common.CommonSettings.userInfo.username;
                var userId = BeldaZo.Common.CommonSettings.userInfo.userID;
                // Fresh collections are bound before any request, so the previous range's rows
                // vanish even if the request then fails.
                SiteList = new ObservableCollection<Website>();
                WebsiteGraphList = new ObservableCollection<TopSitesBlockedViewModel.WebsiteGraph>();
                // A user ID of zero or less skips the request; SiteList stays empty and the chart
                // receives only the 10 fillers.
                if (userId > 0)
                {
                    var baseUri = BeldaZo.Common.CommonSettings.ReportBaseURI;
                    var serviceName = "Top10SitesBlocked";
                    var appName = BeldaZo.Common.CommonSettings.ApplicationName;
                    var apiKey = BeldaZo.Common.CommonSettings.ApiKey;
                    // For days 30 and user 42 the query ends "&Userid=42&Range=30&Device="
                    // followed by the device ID; nothing in it is URL-encoded.
                    var requrl = baseUri + serviceName + "?appname=" + appName + "&apikey=" + apiKey + "&Userid=" + userId + "&Range=" + days + "&Device=" + device;
                    var httpWebRequest = (HttpWebRequest)WebRequest.Create(requrl);
                    // Throws on an error status or a network failure, which the catch below logs.
                    var response = httpWebRequest.GetResponse();
                    var responseData = new StreamReader(response.GetResponseStream()).ReadToEnd();
                    JavaScriptSerializer jss = new JavaScriptSerializer();

                    // The JSON array is read into Website's URL and Count; a literal null body
                    // deserializes to null and adds neither rows nor the placeholder.
                    var jsonResult = jss.Deserialize<List<Website>>(responseData);
                    if (jsonResult != null)
                    {
                        var resultCount = jsonResult.Count;
                        // With no sites returned, the table shows a single placeholder row with
                        // the localized no-record text as its rank and empty URL and count.
                        if (resultCount == 0)
                        {
                            var website = new Model.Website();
                            website.SINumber = LorroRen.Resources.No_record_found;
                            website.URL = "";
                            website.Count = "";
                            SiteList.Add(website);
                        }
                        else
                        {
                            for (int i = 0; i < resultCount; i++)
                            {
                                var website = new Model.Website();
                                var webSiteGraph = new TopSitesBlockedViewModel.WebsiteGraph();
                                #region for web site list
                                // Ranks follow the service's order, starting at 1; the fifth site
                                // gets "5".
                                int SINO = i + 1;
                                website.SINumber = SINO.ToString();
                                website.URL = jsonResult[i].URL;
                                #endregion

                                #region for web SiteGraph
                                // The bar label is the full URL, unlike the shortened labels that
                                // DeviceSiteUsageViewModel builds.
                                webSiteGraph.Name = jsonResult[i].URL;
                                website.Count = jsonResult[i].Count;
                                // A count that is not a valid integer string or null throws here.
                                // The logged exception leaves earlier rows in place
                                // and skips the padding. The current item is added to neither
                                // list.
                                webSiteGraph.Count = Convert.ToInt32(jsonResult[i].Count);
                                #endregion

                                SiteList.Add(website);
                                WebsiteGraphList.Add(webSiteGraph);
                            }
                        }
                    }

                }
                // Fills the chart up to 10 bars without trimming: 4 sites add 6 fillers, 12 sites
                // add none. The padding also runs when the request was skipped or returned an
                // empty array.
                for (int i = WebsiteGraphList.Count; i < 10; i++)
                {
                    var _sitegraph = new TopSitesBlockedViewModel.WebsiteGraph();
                    _sitegraph.Name = "           ";
                    _sitegraph.Count = 0;
                    WebsiteGraphList.Add(_sitegraph);
                }
                // Announces WebsiteGraphList a second time, now that it holds its final items.
                OnPropertyChanged("WebsiteGraphList");
            }
            catch (Exception ex)
            {
                // Reached by failures anywhere in the load, including settings lookup, the
                // request, parsing and count conversion; the partial lists stay bound.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopSiteBlockListInDeviceSiteBlockedViewModel");
            }
        }

        #region Notify Property Changed
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Property names reach here as string literals from the setters, so they must match the
        /// property names exactly for bindings to update.
        /// </summary>
        private void OnPropertyChanged(String propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Skips the write and the event when Object.Equals finds the values equal and returns
        /// false; otherwise stores, notifies under the caller's member name and returns true.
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
