/*
 * Fetches the top blocked keywords for this device over the last 1, 7 or 30 days from a report web
 * service and exposes them as a ranked table (KeywordList) and a chart series (KeywordGraphList).
 * The constructor wires three RelayCommands and loads the 30-day range. Each command reloads with
 * its range, then highlights its own button brushes and resets the other two.
 * LoadTopKeywordBlockList reads user, device and service settings from CommonSettings, calls the
 * service synchronously and pads the chart to 20 bars. The constructor, the handlers and the
 * loader each catch and log their own exceptions, so a failure leaves partly built lists instead
 * of propagating.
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
    public class DeviceKeywordBlockedViewModel : INotifyPropertyChanged
    {
        private ObservableCollection<Model.Keyword> _kewordList = null;
        /// <summary>
        /// After a load that completes without error this holds at least 20 items: real entries in
        /// service order, then blank padding bars.
        /// </summary>
        private ObservableCollection<TopKeyWordBlockedViewModel.KeywordGraph> _keywordGraphlist = null;

        public ObservableCollection<Model.Keyword> KeywordList
        {
            get
            {
                return _kewordList;
            }
            set
            {
                _kewordList = value;
                OnPropertyChanged("KeywordList");
            }
        }

        public ObservableCollection<TopKeyWordBlockedViewModel.KeywordGraph> KeywordGraphList
        {
            get
            {
                return _keywordGraphlist;
            }
            set
            {
                _keywordGraphlist = value;
                OnPropertyChanged("KeywordGraphList");
            }
        }
        /// <summary>
        /// The brush setters raise PropertyChanged on every assignment, even when the new brush
        /// equals the old one.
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
        /// Each command ignores its parameter and reloads with a fixed range of 1, 7 or 30 days
        /// before repainting the button brushes.
        /// </summary>
        public RelayCommand<Object> LastDay { get; set; }
        public RelayCommand<Object> LastWeek { get; set; }
        public RelayCommand<Object> LastMonth { get; set; }

        /// <summary>
        /// No handler can be subscribed while the constructor runs, so the change events raised
        /// here reach nobody; the view reads these values when it binds.
        /// </summary>
        public DeviceKeywordBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);
                // Set through the field, not MonthBackground; DayBackground and WeekBackground
                // stay null until a range command assigns them.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                LoadTopKeywordBlockList(30);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceKeywordBlockedViewModel");
            }
        }
        /// <summary>
        /// The Week and Day handlers below differ only in the range passed and in which pair of
        /// brushes gets the highlight.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                // The loader catches and logs its own errors, so the brushes below are updated
                // even when the fetch fails; this catch only sees failures from the brush code.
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
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceKeywordBlockedViewModel");
            }
        }

        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopKeywordBlockList(7);
                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground =  Brushes.Transparent;
                DayBackground =  Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceKeywordBlockedViewModel");
            }
        }

        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopKeywordBlockList(1);
                WeekBackground =  Brushes.Transparent;
                MonthBackground =  Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceKeywordBlockedViewModel");
            }
        }
        public void LoadTopKeywordBlockList(int days)
        {
            try
            {
                var token = BeldaZo.Common.CommonSettings.Reporttocken;
                var device = BeldaZo.Common.CommonSettings.DeviceId;
                var userName = BeldaZo.Common.CommonSettings.userInfo.username;
                var userId = BeldaZo.Common.CommonSettings.userInfo.userID;
                // Both collections are replaced before the request, so a skipped or failed request
                // leaves empty or partial lists, never the previous range's rows.
                KeywordList = new ObservableCollection<Keyword>();
                KeywordGraphList = new ObservableCollection<TopKeyWordBlockedViewModel.KeywordGraph>();
                // Without a positive user ID no request is made: KeywordList stays empty and the
                // chart holds only the 20 padding bars.
                if (userId > 0)
                {
                    var baseUri = BeldaZo.Common.CommonSettings.ReportBaseURI;
                    var serviceName = "Top10KeywordsBlocked";
                    var appName = BeldaZo.Common.CommonSettings.ApplicationName;
                    var apiKey = BeldaZo.Common.CommonSettings.ApiKey;
                    // With days 7 this yields base +
                    // "Top10KeywordsBlocked?appname=…&apikey=…&Userid=42&Range=7&Device=…"; the
                    // values are concatenated without URL encoding.
                    var requrl = baseUri + serviceName + "?appname=" + appName + "&apikey=" + apiKey + "&Userid=" + userId + "&Range=" + days + "&Device=" + device;
                    var httpWebRequest = (HttpWebRequest)WebRequest.Create(requrl);
                    // Blocks the thread that invoked the command until the response arrives; an
                    // error status or network failure throws and ends in the catch below.
                    var response = httpWebRequest.GetResponse();
                    var responseData = new StreamReader(response.GetResponseStream()).ReadToEnd();
                    JavaScriptSerializer jss = new JavaScriptSerializer();

                    // A body of JSON null deserializes to null, which skips both the rows and the
                    // placeholder, so only the padding is added.
                    var jsonResult = jss.Deserialize<List<Keyword>>(responseData);
                    if (jsonResult != null)
                    {
                        var resultCount = jsonResult.Count;
                        // An empty array gives one placeholder row holding the localized no-record
                        // text in the rank column with blank keyword and count; the chart gets
                        // only padding.
                        if (resultCount == 0)
                        {
                            var keyword = new Keyword();
                            keyword.SINumber = LorroRen.Resources.No_record_found;
                            keyword.keyword = "";
                            keyword.Count = "";
                            KeywordList.Add(keyword);
                        }
                        else
                        {
                            for (int i = 0; i < resultCount; i++)
                            {
                                var keyword = new Keyword();
                                var keywordGraph = new TopKeyWordBlockedViewModel.KeywordGraph();
                                #region for kewword list
                                // Rank is the 1-based position in the service's order, so sorting
                                // is left to the service; the third element gets "3".
                                int SINO = i + 1;
                                keyword.SINumber = SINO.ToString();
                                keyword.keyword = jsonResult[i].keyword;
                                #endregion

                                #region for kewwordGraph list
                                keywordGraph.Name = jsonResult[i].keyword;
                                keyword.Count = jsonResult[i].Count;
                                // Count must be an integer string or null, or this line throws.
                                // The catch then logs the error, keeps the rows added so
                                // far and skips the padding. Both lists are added to only after
                                // these conversions, so a failed item lands in neither list.
                                keywordGraph.Count = Convert.ToInt32(jsonResult[i].Count);
                                #endregion

                                KeywordList.Add(keyword);
                                KeywordGraphList.Add(keywordGraph);
                            }
                        }
                    }

                }
                // Pads the chart up to 20 bars and never trims: 3 real entries get 17 blanks, 25
                // entries get none.
                for (int i = KeywordGraphList.Count; i < 20; i++)
                {
                    var _keywordgraph = new TopKeyWordBlockedViewModel.KeywordGraph();
                    _keywordgraph.Name = "           ";
                    _keywordgraph.Count = 0;
                    KeywordGraphList.Add(_keywordgraph);
                }
                // The setter already announced the empty collection; this raises the event again
                // once it is filled and padded.
                OnPropertyChanged("KeywordGraphList");
            }
            catch (Exception ex)
            {
                // Failures in settings lookup, the request, parsing or count conversion all land
                // here; the method then returns normally.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopKeywordBlockListInDeviceKeywordBlockedViewModel");
            }
        }

         #region Notify Property Changed
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Setters pass their property name as a string literal, so renaming a property means
        /// updating that literal too.
        /// </summary>
        private void OnPropertyChanged(String propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Writes and notifies only when Object.Equals sees a different value and returns whether
        /// it did; CallerMemberName supplies the calling property's name.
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
