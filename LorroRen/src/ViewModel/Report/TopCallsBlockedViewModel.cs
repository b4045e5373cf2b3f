/*
 * Builds the blocked-calls report. On construction, and whenever the LastDay, LastWeek or
 * LastMonth command runs, LoadTopCallBlockList requests the Top10Blocked report for a 1, 7 or 30
 * day range. It deserializes the JSON reply into Call items and fills a numbered table
 * (CallBlockList) and graph bars keyed by number (NumberBlockList). Each handler reloads first and
 * then recolors the range selectors so the chosen one is highlighted. After a request the graph is
 * padded to ten bars; without a user id it stays empty. Errors are logged through ErrorAnalytics
 * rather than thrown.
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
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Windows.Media;

namespace BeldaZo.ViewModel.Report
{
    /// <summary>
    /// Report View Model Class
    /// </summary>
    public class TopCallsBlockedViewModel : INotifyPropertyChanged
    {

        /// <summary>
        /// Table rows; replaced by a new collection on each load, after which rows are added
        /// through this field.
        /// </summary>
        private ObservableCollection<Call> _callList = null;
        public ObservableCollection<Call> CallBlockList
        {
            get { return _callList; }
            set { _callList = value; OnPropertyChanged(nameof(CallBlockList)); }
        }

        /// <summary>
        /// Graph bars, one per returned number plus blank padding up to ten. New instances are
        /// assigned through the property, and bars are then added through this field.
        /// </summary>
        ObservableCollection<NumberGraph> _numberGraphlist = null;
        public ObservableCollection<NumberGraph> NumberBlockList
        {
            get { return _numberGraphlist; }
            set { _numberGraphlist = value; OnPropertyChanged(nameof(NumberBlockList)); }
        }

        /// <summary>
        /// One bar of the graph: the number exactly as received and its count as an integer.
        /// </summary>
        public class NumberGraph
        {
            public string Number { get; set; }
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
        /// Starts on the 30-day range. The month fill is written to its field without notification,
        /// and the week and day fills stay null until a command runs.
        /// </summary>
        public TopCallsBlockedViewModel()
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
                LoadTopCallBlockList(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopCallsBlockedViewModel");
            }
        }

        /// <summary>
        /// Reloads for 30 days, then highlights Month. LoadTopCallBlockList catches its own errors,
        /// so the brushes change even when the load fails.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadTopCallBlockList(30);
                MonthBackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopCallsBlockedViewModel");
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
                LoadTopCallBlockList(7);

                WeekBackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopCallsBlockedViewModel");
            }
        }

        /// <summary>
        /// Reloads for 1 day, then highlights Day and resets Week and Month.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopCallBlockList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = new BrushConverter().ConvertFromString("#4FDAA0") as SolidColorBrush;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopCallsBlockedViewModel");
            }
        }

        /// <summary>
        /// Fetches the blocked-calls report for the given number of days and rebuilds both lists;
        /// never throws, since every failure is logged and ends the load early.
        /// </summary>
        public void LoadTopCallBlockList(int days)
        {
            try
            {
                // Requires CommonSettings.userInfo to be set; if it is null this read throws and
                // the catch logs it.
                var username = BeldaZo.Common.CommonSettings.userInfo.username;
                var userId = BeldaZo.Common.CommonSettings.userInfo.userID;
                // Both lists are replaced, and both setters notify before any request, so a
                // skipped or failed load shows empty lists instead of the previous range.
                CallBlockList = new ObservableCollection<Call>();
                NumberBlockList = new ObservableCollection<NumberGraph>();
                // With a user id of zero or less nothing is requested and the padding is skipped,
                // so the graph stays empty.
                if (userId > 0)
                {
                    string baseuri = CommonSettings.ReportBaseURI;
                    string servicename = "Top10Blocked";
                    string applicationname = CommonSettings.ApplicationName;
                    string apikey = CommonSettings.ApiKey;
                    // The days value (1, 7 or 30) is sent as Range, and Device is sent empty.
                    HttpWebRequest wr = (HttpWebRequest)WebRequest.Create(baseuri + servicename + "?appname=" + applicationname + "&apikey=" + apikey + "&Userid=" + userId + "&Range=" + days + "&Device=" + "");
                    // Blocking call. An HTTP error status or network failure throws here and goes
                    // to the catch, which also skips the padding.
                    HttpWebResponse response = (HttpWebResponse)wr.GetResponse();
                    StreamReader reader = new StreamReader(response.GetResponseStream());
                    string results = reader.ReadToEnd();
                    JavaScriptSerializer serializer = new JavaScriptSerializer();

                    List<Call> obj = new List<Call>();
                    obj = serializer.Deserialize<List<Call>>(results);
                    // The reply is expected to be a JSON array of objects with Number and Count. A
                    // null result adds no rows but still reaches the padding.
                    if (obj != null)
                    {
                        var count = obj.Count;
                        if (count != 0)
                        {
                            for (int i = 0; i < count; i++)
                            {
                                Call call = new Call();
                                NumberGraph numberGraph = new NumberGraph();
                                // Rows keep the server's order and are numbered from 1; e.g. four
                                // numbers get SINumber "1" through "4".
                                int sno = i + 1;
                                call.SINumber = sno.ToString();
                                call.Number = obj[i].Number;

                                // The graph shows the number unchanged, unlike the app reports,
                                // which shorten names.
                                numberGraph.Number = obj[i].Number;
                                call.Count = obj[i].Count;

                                // Count arrives as text. A null string converts to 0, while
                                // non-numeric text throws, ending the load with partial lists and
                                // no padding.
                                numberGraph.Count = Convert.ToInt32(obj[i].Count);
                                _numberGraphlist.Add(numberGraph);
                                _callList.Add(call);
                            }
                        }
                        else
                        {
                            // An empty report gives one table row with the localized no-record
                            // text; no bars are added, so the padding creates ten blank ones.
                            Call call = new Call();
                            call.SINumber = LorroRen.Resources.No_record_found;
                            call.Number = "";
                            call.Count = "";
                            CallBlockList.Add(call);
                        }
                    }

                    // Pads the graph to at least ten bars with blank numbers and zero counts; e.g.
                    // 4 numbers get 6 blanks, while 12 get none.
                    for (int i = _numberGraphlist.Count; i < 10; i++)
                    {

                        NumberGraph numberGraph = new NumberGraph();
                        numberGraph.Number = "         ";
                        numberGraph.Count = 0;
                        _numberGraphlist.Add(numberGraph);
                    }

                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopCallBlockListInTopCallsBlockedViewModel");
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
