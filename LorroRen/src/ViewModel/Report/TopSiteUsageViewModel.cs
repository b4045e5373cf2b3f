/*
 * Fetches a user's most-visited sites from the report service for a range of 1, 7 or 30 days and
 * exposes them as a table list and a chart list for data binding. Each command reloads for its
 * range, then swaps the Day, Week and Month button brushes so the chosen one is highlighted.
 * LoadTopSiteList clears urls, rebuilds both collections from the reply and passes each site
 * through splitstring to get a short chart label. Because splitstring checks urls for labels
 * already handed out, a site's label depends on which sites came before it in the reply. The
 * constructor loads 30 days with Month highlighted.
 */
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using LorroRen;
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
    public class TopSiteUsageViewModel : INotifyPropertyChanged
    {
        #region Variable declaration
        /// <summary>
        /// Table rows holding the full URL, a 1-based rank and the count string; replaced by a new
        /// collection on each load.
        /// </summary>
        private ObservableCollection<Website> _websiteList;
        /// <summary>
        /// Chart points labelled with the short name from splitstring; left as an empty collection
        /// when the reply has no rows.
        /// </summary>
        private ObservableCollection<SiteGraph> _siteGraphlist;
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;
        #endregion

        #region Properties
        public ObservableCollection<Website> WebSiteList
        {
            get { return _websiteList; }
            set { _websiteList = value; OnPropertyChanged("WebSiteList"); }
        }
        /// <summary>
        /// The setter raises no notification; LoadTopSiteList raises "SiteGraphList" once after the
        /// rows are added.
        /// </summary>
        public ObservableCollection<SiteGraph> SiteGraphList
        {
            get { return _siteGraphlist; }
            set { _siteGraphlist = value; }
        }

        /// <summary>
        /// Each range button has a foreground and a background brush: the selected range gets the
        /// highlight background with white text, the other two a transparent background with black
        /// text.
        /// </summary>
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

        #region Command
        /// <summary>
        /// Bound commands; the parameter is ignored, and each one reloads for its range before
        /// restyling the buttons.
        /// </summary>
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }
        #endregion
        /// <summary>
        /// Holds every label splitstring has returned since LoadTopSiteList last cleared it.
        /// </summary>
        public List<string> urls = new List<string>();

        #region Constructor
        public TopSiteUsageViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);
                // Written to the field, bypassing the setter, so no notification is raised; the
                // day and week backgrounds stay null until a command sets them.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                // 30 days matches the Month button highlighted above.
                LoadTopSiteList(30);
            }
            catch (Exception ex)
            {
                // Setup errors are logged and swallowed, so the view model is still created.
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopSiteUsageViewModel");
            }
        }
        #endregion

        #region methods
        /// <summary>
        /// Reloads for 30 days, then highlights Month. LoadTopSiteList logs its own failures, so
        /// the buttons restyle even when the fetch failed.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopSiteUsageViewModel");
            }
        }
        /// <summary>
        /// Same steps as OnLastMonth with a 7-day range and the Week button highlighted.
        /// </summary>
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopSiteUsageViewModel");
            }
        }
        /// <summary>
        /// Same steps as OnLastMonth with a 1-day range and the Day button highlighted.
        /// </summary>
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopSiteUsageViewModel");
            }
        }
        /// <summary>
        /// splitstring
        /// </summary>
        /// <param name="name">Url</param>
        /// <returns>returns the url without "www." up to its first dot, or the whole url if that part was already used</returns>
        public string splitstring(string name)
        {
            // Any exception, including the one raised for a null name, is logged and null is
            // returned, which then becomes the chart label.
            try
            {
                string URL = name.Replace("www.", string.Empty);
                // A name with no dot is kept whole as the label.
                if (URL.Contains('.'))
                {
                    // Keeps the text before the first dot: "example.com" gives "example", and
                    // "mail.example.com" gives "mail".
                    int position = URL.IndexOf('.');
                    URL = URL.Substring(0, position);
                }

                bool value = urls.Contains(URL);
                if (value)
                {
                    urls.Add(name);
                    return name;
                }
                else
                {
                    urls.Add(URL);
                    return URL;
                }
            }
            catch (Exception ex)
            { ErrorAnalytics.ErrorLogAnalytics(ex, "splitstringInTopSiteUsageViewModel"); return null; }
        }
        /// <summary>
        /// Requests the top sites for the last days days and rebuilds both lists from the reply.
        /// Any exception is logged here and not rethrown; the lists were already replaced, so a
        /// failed request leaves them empty.
        /// </summary>
        public void LoadTopSiteList(int days)
        {
            try
            {
                string username = CommonSettings.userInfo.username;
                int userid = CommonSettings.userInfo.userID;
                WebSiteList = new ObservableCollection<Website>();
                SiteGraphList = new ObservableCollection<SiteGraph>();
                // Clearing here means label clashes are checked only within this load, so labels
                // from an earlier range do not force full names in this one.
                urls.Clear();
                // A user id of 0 or less skips the request; the lists stay empty and only the
                // graph notification below is raised.
                if (userid > 0)
                {
                    #region New Top Site Usage
                    var reportBaseUrl = CommonSettings.ReportBaseURI;
                    string APPLICATIONNAME = CommonSettings.ApplicationName;
                    string ApiKey = CommonSettings.ApiKey;
                    // Query for the Top10SitesUsed endpoint: application name, API key, user id
                    // and Range set to the day count, with Device left empty.
                    var url = reportBaseUrl + "Top10SitesUsed" + "?appname=" + APPLICATIONNAME + "&apikey=" + ApiKey + "&Userid=" + userid + "&Range=" + days + "&Device=";
                    var httpWebRequest = (HttpWebRequest)WebRequest.Create(url);
                    // Synchronous call: the caller, including a command run from the view, waits
                    // until the response arrives or the request throws.
                    var httpResponse = httpWebRequest.GetResponse();
                    var streamReader = new StreamReader(httpResponse.GetResponseStream());
                    var result = streamReader.ReadToEnd();
                    var serializer = new JavaScriptSerializer();
                    // The JSON array is mapped onto Website objects by property name; a reply of
                    // null gives a null list and adds no rows.
                    var newtest = serializer.Deserialize<List<Website>>(result);

                    if (newtest != null)
                    {
                        var siteurls = newtest.Count;
                        // An empty reply shows one placeholder row with the localized no-records
                        // text in the rank column; the chart list stays an empty collection.
                        if (siteurls == 0)
                        {
                            Website sml = new Website();
                            sml.SINumber = Resources.No_records_found;
                            sml.URL = "";
                            sml.Count = "";
                            WebSiteList.Add(sml);
                        }
                        else
                        {
                            for (int i = 0; i < siteurls; i++)
                            {
                                Website sml = new Website();
                                SiteGraph siteGraph = new SiteGraph();
                                // Rank follows the reply order, starting at "1".
                                int sno = i + 1;
                                sml.SINumber = sno.ToString();
                                siteGraph.URL = newtest[i].URL;
                                // Only the chart gets the shortened label; the table keeps the
                                // full URL from the reply. Rows must pass through splitstring in
                                // reply order for the clash check to give the results described
                                // there.
                                siteGraph.URL = splitstring(siteGraph.URL);
                                sml.URL = newtest[i].URL;
                                sml.Count = newtest[i].Count;
                                // Convert.ToInt32 turns a null count into 0 and throws on
                                // non-numeric text, which ends the loop with only the earlier rows
                                // added and skips the notification below.
                                siteGraph.Count = Convert.ToInt32(newtest[i].Count);
                                WebSiteList.Add(sml);
                                SiteGraphList.Add(siteGraph);
                            }
                        }
                    }
                    #endregion
                }
                // Raised here instead of in the setter so the chart rebinds once after all its
                // rows are added.
                OnPropertyChanged("SiteGraphList");
            }
            catch (Exception ex)
            { ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopSiteListInTopSiteUsageViewModel"); }
        }
        #endregion

        #region INotifyPropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raises PropertyChanged only when a handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Stores the value and raises PropertyChanged under the calling property's name only when
        /// it differs by Equals, returning whether it changed.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value,
    [CallerMemberName] string propertyName = null)
        {
            if (Equals(storage, value))
            {
                return false;
            }

            storage = value;
            // Ensure the property name matches the calling property
            OnPropertyChanged(propertyName);

            return true;
        }
        #endregion

        /// <summary>
        /// Chart point: the short site label and the count converted to int.
        /// </summary>
        public class SiteGraph
        {
            public string URL { get; set; }
            public int Count { get; set; }
        }

    }
}
