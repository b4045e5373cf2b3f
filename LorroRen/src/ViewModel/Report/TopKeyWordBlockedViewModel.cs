/*
 * Builds a ranking of blocked keywords for the signed-in user over the last 1, 7 or 30 days, as
 * table rows in KeywordList and bar entries in KeywordGraphList. Each of the three commands calls
 * LoadTopKeywordBlockList with its day count. That call replaces both collections with fresh ones,
 * filled from a synchronous HTTP request to the report service. The command then restyles the
 * range buttons so only the chosen one has the highlight background and white text. The
 * constructor starts in the 30-day state, and every change reaches bindings through
 * PropertyChanged.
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
   public class TopKeyWordBlockedViewModel : INotifyPropertyChanged
    {
        private ObservableCollection<Keyword> _kewordList;

        private ObservableCollection<KeywordGraph> _keywordGraphlist;

        /// <summary>
        /// Brush pairs for the three range buttons: the selected range gets the highlight
        /// background and a white foreground, the other two get transparent and black.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;

        private Brush _monthforeground;


        private Brush _daybackground;

        private Brush _monthbackground;

        private Brush _weekbackground;
        /// <summary>
        /// Setting replaces the whole collection and notifies, so a bound view switches to the new
        /// instance; each load assigns a new, empty collection here before adding rows.
        /// </summary>
        public ObservableCollection<Keyword> KeywordList
        {
            get => _kewordList;
            set
            {
                _kewordList = value;
                OnPropertyChanged(nameof(KeywordList));
            }
        }
        /// <summary>
        /// After a load this holds one entry per returned keyword, followed by blank padding up to
        /// 20 entries.
        /// </summary>
        public ObservableCollection<KeywordGraph> KeywordGraphList
        {
            get => _keywordGraphlist;
            set
            {
                _keywordGraphlist = value;
                OnPropertyChanged(nameof(KeywordGraphList));
            }
        }


        /// <summary>
        /// Like the other brush properties, the setter raises PropertyChanged on every assignment,
        /// even when the same brush is assigned again.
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
        /// Commands bound to the range buttons; each handler ignores the command parameter.
        /// </summary>
        public RelayCommand<Object> LastDay { get; set; }
        public RelayCommand<Object> LastWeek { get; set; }

        public RelayCommand<Object> LastMonth { get; set; }

        /// <summary>
        /// Wires the commands and sets up the month state before the first load; an exception here
        /// goes to ErrorAnalytics tagged with the class name.
        /// </summary>
        public TopKeyWordBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<Object>(OnLastDay);
                LastWeek = new RelayCommand<Object>(OnLastWeek);
                LastMonth = new RelayCommand<Object>(OnLastMonth);
                // Written to the field rather than the property, so no notification is raised; the
                // day and week backgrounds stay null until a command assigns them.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;

                // The first load covers 30 days, matching the month highlight set just above.
                LoadTopKeywordBlockList(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopKeyWordBlockedViewModel");
            }
        }

        /// <summary>
        /// Reloads for 30 days and then highlights the month button; because the load comes first,
        /// the buttons restyle only after the request has returned.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadTopKeywordBlockList(30);
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopKeyWordBlockedViewModel");
            }
        }

        /// <summary>
        /// Same sequence as OnLastMonth, with a 7-day range and the week button highlighted.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopKeywordBlockList(7);

                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopKeyWordBlockedViewModel");
            }
        }

        /// <summary>
        /// A 1-day range, with the day button highlighted and the other two reset.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopKeywordBlockList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopKeyWordBlockedViewModel");
            }
        }
		
		/// <summary>
        /// Load top keyword block list
        /// </summary>
        /// <param name="days">days</param>
        public void LoadTopKeywordBlockList(int days)
        {
            // Needs CommonSettings.userInfo to be set. A userID of 0 or less skips the request and
            // leaves an empty table and a graph of 20 blank entries. Any exception is swallowed by
            // the empty catch, and the rows added before it remain.
            try
            {
                string username = CommonSettings.userInfo.username;
                int userid = CommonSettings.userInfo.userID;
                // New collections on every call, so results from an earlier range never mix with
                // the new ones.
                KeywordList = new ObservableCollection<Keyword>();
                KeywordGraphList = new ObservableCollection<KeywordGraph>();


                if (userid > 0)
                {
                    
                    string BaseURI = CommonSettings.ReportBaseURI;
                    string method = "Top10KeywordsBlocked";
                    string appname = CommonSettings.ApplicationName;
                    string apikey = CommonSettings.ApiKey;

                    // The query string carries the application name, API key, user id and the day
                    // count as Range, with Device sent empty. GetResponse blocks the calling
                    // thread until the service answers, and a failed request throws into the
                    // catch.
                    HttpWebRequest request = (HttpWebRequest)WebRequest.Create(BaseURI + method + "?appname=" + appname + "&apikey=" + apikey + "&Userid=" + userid + "&Range=" + days + "&Device=");
                    HttpWebResponse response = (HttpWebResponse)request.GetResponse();
                    Stream receiveStream = response.GetResponseStream();
                    StreamReader readStream = new StreamReader(receiveStream);
                    string dataString = readStream.ReadToEnd();
                    JavaScriptSerializer scriptSerializer = new JavaScriptSerializer();
                    // The body is read as a JSON array of Keyword objects; a null result adds no
                    // rows, and only the padding below runs.
                    List<Keyword> site = scriptSerializer.Deserialize<List<Keyword>>(dataString);
                    if (site != null)
                    {
                        int siteCount = site.Count;
                        // An empty result gives the table one placeholder row: SINumber holds the
                        // localized no-record text and the other cells are blank. The graph gets
                        // nothing here and is filled only by the padding.
                        if (siteCount == 0)
                        {
                            Keyword keyword = new Keyword();
                            keyword.SINumber = LorroRen.Resources.No_record_found;
                            keyword.keyword = "";
                            keyword.Count = "";
                            KeywordList.Add(keyword);
                        }
                        else
                        {


                            for (int i = 0; i < siteCount; i++)
                            {
                                Keyword keyword = new Keyword();
                                KeywordGraph keywordGraph = new KeywordGraph();
                                // Rank is the 1-based position in the response order; for example,
                                // the third item gets "3".
                                keyword.SINumber = (i + 1).ToString();
                                keyword.keyword = site[i].keyword;
                                keywordGraph.Name = site[i].keyword;
                                keyword.Count = (site[i].Count).ToString();
                                // The count is parsed to an integer for the bar height; a value
                                // that is not a number throws, which ends the load with the rows
                                // added so far.
                                keywordGraph.Count = Convert.ToInt32(site[i].Count);
                                KeywordList.Add(keyword);
                                KeywordGraphList.Add(keywordGraph);
                            }
                        }
                    }
                   
                }

                // Pads the graph to at least 20 zero-height bars with space-only names. With 3
                // results, i runs from 3 to 19 and adds 17 fillers; 20 or more results add none.
                for (int i = KeywordGraphList.Count; i < 20; i++)
                {
                    KeywordGraph keywordGraph = new KeywordGraph();
                    keywordGraph.Name = "           ";
                    keywordGraph.Count = 0;
                    KeywordGraphList.Add(keywordGraph);
                }

                // Raised again once the collection is complete, so bindings on KeywordGraphList
                // re-read the finished list.
                OnPropertyChanged(nameof(KeywordGraphList));
            }
            catch (Exception)
            {

            }
        }

      


        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged for the given name; does nothing when no handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Change property value
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName]string propertyName = null)
        {
            // Equal values, compared with object.Equals, leave storage untouched and raise no
            // event; the return value tells the caller whether a change happened, and propertyName
            // defaults to the calling member's name.
            if (object.Equals(storage, value)) return false;
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }






        /// <summary>
        /// One graph bar: a label and an integer height.
        /// </summary>
        public class KeywordGraph
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }



    }
}
