/*
 * Builds the ranking of blocked websites for the signed-in user over 1, 7 or 30 days, as table
 * rows in SiteList and bars in WebsiteGraphList. The three range commands each call
 * LoadTopSiteBlockList with their day count and then restyle the buttons so only the chosen range
 * is highlighted. The constructor starts with 30 days. Each load fetches JSON synchronously from
 * the report service, rebuilds both collections, and pads the graph with blank bars to at least
 * 10. Changes reach bindings through PropertyChanged.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using System.Web;
using LorroRen.Common;
using System.Net;
using System.IO;
using System.Windows.Media;
using System.Web.Script.Serialization;

namespace BeldaZo.ViewModel.Report
{
   public class TopSitesBlockedViewModel : INotifyPropertyChanged
    {
        private ObservableCollection<Website> _siteList;

        private ObservableCollection<WebsiteGraph> _websiteGraphlist;

        /// <summary>
        /// Brushes for the day, week and month buttons; the selected one gets the highlight
        /// background and white text, the rest transparent and black.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;

        private Brush _monthforeground;


        private Brush _daybackground;

        private Brush _monthbackground;

        private Brush _weekbackground;
        /// <summary>
        /// Replacing the collection raises PropertyChanged so the table rebinds to the new
        /// instance; each load starts by assigning an empty one.
        /// </summary>
        public ObservableCollection<Website> SiteList
        {
            get => _siteList;
            set
            {
                _siteList = value;
                OnPropertyChanged(nameof(SiteList));
            }
        }
        /// <summary>
        /// Holds the returned sites in response order followed by blank filler bars, at least 10
        /// entries after any load that reaches the padding.
        /// </summary>
        public ObservableCollection<WebsiteGraph> WebsiteGraphList
        {
            get => _websiteGraphlist;
            set
            {
                _websiteGraphlist = value;
                OnPropertyChanged(nameof(WebsiteGraphList));
            }
        }


        /// <summary>
        /// The brush setters notify on every assignment without comparing to the previous value.
        /// </summary>
        public Brush DayForeGround
        {
            get => _dayforeground;
            set { _dayforeground = value; OnPropertyChanged(nameof(DayForeGround)); }

        }




        public Brush WeekForeGround
        {
            get => _weekforeground;
            set { _weekforeground = value; OnPropertyChanged(nameof(WeekForeGround)); }

        }





        public Brush MonthForeGround
        {
            get => _monthforeground;

            set { _monthforeground = value; OnPropertyChanged(nameof(MonthForeGround)); }

        }







        public Brush DayBackground
        {
            get => _daybackground;

            set { _daybackground = value; OnPropertyChanged(nameof(DayBackground)); }

        }




        public Brush MonthBackground
        {
            get => _monthbackground;

            set { _monthbackground = value; OnPropertyChanged(nameof(MonthBackground)); }

        }



        public Brush WeekBackground
        {
            get => _weekbackground;

            set { _weekbackground = value; OnPropertyChanged(nameof(WeekBackground)); }

        }










        /// <summary>
        /// Range commands for the view; the command parameter is unused by the handlers.
        /// </summary>
        public RelayCommand<Object> LastDay { get; set; }
        public RelayCommand<Object> LastWeek { get; set; }

        public RelayCommand<Object> LastMonth { get; set; }

        /// <summary>
        /// Sets up the commands and the month-selected look, then loads 30 days; exceptions go to
        /// ErrorAnalytics tagged with the class name.
        /// </summary>
        public TopSitesBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<Object>(OnLastDay);
                LastWeek = new RelayCommand<Object>(OnLastWeek);
                LastMonth = new RelayCommand<Object>(OnLastMonth);
                // Set on the field, so no event fires; the day and week backgrounds are null until
                // a command assigns them.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;

                LoadTopSiteBlockList(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopSitesBlockedViewModel");
            }
        }
        /// <summary>
        /// The 30-day load runs before the restyle, so the buttons change only after the request
        /// completes.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopSitesBlockedViewModel");
            }
        }

        /// <summary>
        /// 7-day range with the week button highlighted.
        /// </summary>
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopSitesBlockedViewModel");
            }
        }

        /// <summary>
        /// 1-day range with the day button highlighted.
        /// </summary>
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopSitesBlockedViewModel");
            }
        }

        /// <summary>
        /// Expects CommonSettings.userInfo to be set. A userID of 0 or less sends no request,
        /// giving an empty table and 10 blank bars. Exceptions are logged with a method-specific
        /// tag, and rows added before the failure stay.
        /// </summary>
        public void LoadTopSiteBlockList(int days)
        {
            try
            {
                string username = CommonSettings.userInfo.username;
                int userid = CommonSettings.userInfo.userID;

                // New collections every call, so the previous range's rows are dropped.
                SiteList = new ObservableCollection<Website>();
				WebsiteGraphList = new ObservableCollection<WebsiteGraph>();


                if (userid > 0)
                {
                        string BaseURI = CommonSettings.ReportBaseURI;
                        string method = "Top10SitesBlocked";
                        string appname = CommonSettings.ApplicationName;
                        string apikey = CommonSettings.ApiKey;

                        // The query string holds the application name, API key, user id, the day
                        // count as Range and an empty Device. GetResponse blocks until the service
                        // replies, and errors throw into the catch.
                        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(BaseURI + method + "?appname=" + appname + "&apikey=" + apikey + "&Userid=" + userid + "&Range=" + days + "&Device=");
                        HttpWebResponse response = (HttpWebResponse)request.GetResponse();
                        Stream receiveStream = response.GetResponseStream();
                        StreamReader readStream = new StreamReader(receiveStream);
                        string dataString = readStream.ReadToEnd();
                        JavaScriptSerializer scriptSerializer = new JavaScriptSerializer();
                        // Parsed as a JSON array of Website objects; a null result skips row
                        // building and goes straight to the padding.
                        List<Website> site = scriptSerializer.Deserialize<List<Website>>(dataString);
                        if (site != null)
                        {
                            int siteCount = site.Count;
                            // An empty array adds one table row whose SINumber is the localized
                            // no-record text with blank URL and Count; the graph is left for the
                            // padding to fill.
                            if (siteCount == 0)
                            {
                                Website website = new Website();
                                website.SINumber = LorroRen.Resources.No_record_found;
                                website.URL = "";
                                website.Count = "";
                                SiteList.Add(website);
                            }
                            else
                            {

                                for (int i = 0; i < siteCount; i++)
                                {
                                    Website website = new Website();
                                    WebsiteGraph websiteGraph = new WebsiteGraph();
                                    // Rank is the 1-based index in response order.
                                    website.SINumber = (i + 1).ToString();
                                    website.URL = site[i].URL;
                                    websiteGraph.Name = site[i].URL;
                                    website.Count = (site[i].Count).ToString();
                                    // Parses the count text to an integer bar height; non-numeric
                                    // text throws and ends the load, which is then logged.
                                    websiteGraph.Count = Convert.ToInt32(site[i].Count);
                                    SiteList.Add(website);
                                    WebsiteGraphList.Add(websiteGraph);
                                }
                            }
                            
                        }


                    
                }
                // Pads to at least 10 bars of zero height with space-only names. For example, 4
                // results add 6 fillers (i from 4 to 9), and 10 or more add none.
                for (int i = WebsiteGraphList.Count; i < 10; i++)
                {
                    WebsiteGraph website = new WebsiteGraph();
                    website.Name = "           ";
                    website.Count = 0;
                    WebsiteGraphList.Add(website);
                }
                // Re-raised after padding so bindings on WebsiteGraphList pick up the completed
                // list.
                OnPropertyChanged(nameof(WebsiteGraphList));
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopSiteBlockListInTopSitesBlockedViewModel");
            }
        }
 
        

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            // Raises the event for the named property if anyone is subscribed.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Change property value
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName]string propertyName = null)
        {
            // Skips the write and the event when object.Equals finds the values equal, returning
            // false; otherwise it stores, notifies under the calling member's name and returns
            // true.
            if (object.Equals(storage, value)) return false;
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }



        /// <summary>
        /// One graph bar: the site URL as its name and an integer count.
        /// </summary>
        public class WebsiteGraph
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }

        
    }
}
