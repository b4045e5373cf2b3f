/*
 * Loads a per-day report of blocked and logged site counts for the signed-in user and exposes it
 * for binding as a table plus two chart series. Three relay commands, one each for a 1, 7 and 30
 * day range, reload the data and then swap the button brushes so that only the chosen range is
 * highlighted. LoadWebDetails replaces all three collections through their setters on each call,
 * and the view is notified of each replacement. The request is synchronous, and every failure is
 * passed to ErrorAnalytics instead of being thrown to the caller.
 */
using BeldaZo.Common;
using BeldaZo.Model;
using LorroRen;
using LorroRen.Common;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Net;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Media;

namespace BeldaZo.ViewModel.Report
{
    public class AdminWebReportViewModel : INotifyPropertyChanged
    {


        #region class variable
        /// <summary>
        /// Table rows shown to the user; one row per record returned by the server, or a single
        /// placeholder row when the server returns none.
        /// </summary>
        private ObservableCollection<ReportData> _webdata;
        /// <summary>
        /// Chart series of log counts per date, capped at ten real points and padded to exactly ten
        /// when there are fewer.
        /// </summary>
        private ObservableCollection<CallGraph> _loggraph;
        /// <summary>
        /// Chart series of blocked counts per date, built in step with LogGraph so both series
        /// always have the same length.
        /// </summary>
        private ObservableCollection<CallGraph> _blockgraph;
        /// <summary>
        /// Foreground and background brushes for the three range buttons; the selected range gets
        /// white text on the highlight colour, and the others get black text on a transparent
        /// background.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;
        #endregion

        #region public property

        /// <summary>
        /// Each setter swaps in a whole new collection and raises PropertyChanged, which is how a
        /// reload reaches the view.
        /// </summary>
        public ObservableCollection<ReportData> WebData
        { get { return _webdata; } set { _webdata = value; OnPropertyChanged("WebData"); } }
        public ObservableCollection<CallGraph> LogGraph
        { get { return _loggraph; } set { _loggraph = value; OnPropertyChanged("LogGraph"); } }
        public ObservableCollection<CallGraph> BlockGraph
        { get { return _blockgraph; } set { _blockgraph = value; OnPropertyChanged("BlockGraph"); } }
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

        #region relay command
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }
        #endregion

        #region AdminDeviceReportViewModel
        /// <summary>
        /// Starts on the 30 day range so that its initial state matches OnLastMonth.
        /// </summary>
        public AdminWebReportViewModel()
        {
            try
            {

                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);


                // Writes the field without notification, which is enough before any binding
                // exists; WeekBackground and DayBackground stay null until a command runs.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;

                // LoadWebDetails catches its own exceptions, so the outer catch here only sees
                // failures from the lines above.
                LoadWebDetails(30);
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "AdminWebReportViewModel");
            }
        }

        /// <summary>
        /// Reloads 30 days of data and highlights the month button.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                // The load runs before the brushes change; because LoadWebDetails handles its own
                // errors, the highlight still switches when the load fails.
                LoadWebDetails(30);

                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "OnLastMonthInAdminWebReportViewModel");
            }
        }

        /// <summary>
        /// Reloads 7 days of data and highlights the week button.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadWebDetails(7);

                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "OnLastWeekInAdminWebReportViewModel");
            }
        }

        /// <summary>
        /// Reloads 1 day of data and highlights the day button.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadWebDetails(1);

                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "OnLastDayInAdminWebReportViewModel");
            }
        }

        /// <summary>
        /// Fetches the report for the last days days and rebuilds WebData, BlockGraph and LogGraph
        /// from it.
        /// </summary>
        public void LoadWebDetails(int days)
        {
            try
            {
                string token = CommonSettings.userInfo.username;
                int userID = CommonSettings.userInfo.userID;
                // The collections are replaced before the userID check, so a user ID of 0 or less
                // leaves all three empty and adds no padding.
                WebData = new ObservableCollection<ReportData>();
                BlockGraph = new ObservableCollection<CallGraph>();
                LogGraph = new ObservableCollection<CallGraph>();
                if (userID > 0)
                {
                    string URI = CommonSettings.ReportBaseURI;
                    string functionname = "SitesPerDay";

                    #region CF72
                    // Range carries the day count and Device is sent empty; the query values are
                    // joined into the URL as they are.
                    var request = (HttpWebRequest)System.Net.WebRequest.Create(URI + functionname + "?appname=" + CommonSettings.ApplicationName + "&apikey=" + CommonSettings.ApiKey + "&Userid=" + userID + "&Range=" + days + "&Device=" + "");
                    // GetResponse blocks the calling thread until the server answers; a network or
                    // HTTP error goes to the catch below.
                    var response = request.GetResponse();
                    string responseText = new System.IO.StreamReader(response.GetResponseStream()).ReadToEnd();

                    System.Web.Script.Serialization.JavaScriptSerializer ser = new System.Web.Script.Serialization.JavaScriptSerializer();
                    // A JSON body of null deserializes to null, which skips the row-building step
                    // but still reaches the padding loop.
                    List<ReportData> webBlockList = ser.Deserialize<List<ReportData>>(responseText);
                    #endregion

                    if (webBlockList != null)
                    {
                        int count = webBlockList.Count;
                        // An empty list produces one row with the localized no-record text in
                        // SINumber and blank fields, so the table is never shown empty.
                        if (count == 0)
                        {
                            ReportData list = new ReportData();
                            list.SINumber = Resources.No_record_found;
                            list.BlockedCount = "";
                            list.LogCount = "";
                            list.LogDate = "";
                            WebData.Add(list);
                        }
                        else
                        {
                            for (int i = 0; i < count; i++)
                            {
                                // Row numbers start at 1: the third record is shown as "3".
                                int isnumber = i + 1;

                                ReportData list = new ReportData();
                                list.SINumber = isnumber.ToString();
                                list.BlockedCount = webBlockList[i].BlockedCount;
                                list.LogCount = webBlockList[i].LogCount;
                                // Keeps only the first 10 characters of LogDate; a shorter string
                                // throws and stops the loop, leaving the rows added so far.
                                list.LogDate = webBlockList[i].LogDate.Substring(0, 10);
                                WebData.Add(list);
                                // Only the first ten records feed the charts; with 15 records the
                                // table gets 15 rows and each graph gets 10 points.
                                if (i < 10)
                                {
                                    CallGraph log = new CallGraph();
                                    log.Date = webBlockList[i].LogDate.Substring(0, 10);
                                    // Convert.ToInt32 turns a null string into 0 and throws on
                                    // non-numeric text.
                                    log.Count = Convert.ToInt32(webBlockList[i].BlockedCount);
                                    BlockGraph.Add(log);

                                    CallGraph list1 = new CallGraph();
                                    list1.Date = webBlockList[i].LogDate.Substring(0, 10);
                                    list1.Count = Convert.ToInt32(webBlockList[i].LogCount);
                                    LogGraph.Add(list1);
                                }
                            }
                        }
                    }
                    // Pads both graphs up to ten points with blank-dated zero entries; with 3
                    // records, indices 3 to 9 add 7 blanks to each.
                    for (int i = BlockGraph.Count; i < 10; i++)
                    {
                        CallGraph log = new CallGraph();
                        log.Date = "         ";
                        log.Count = 0;
                        BlockGraph.Add(log);

                        CallGraph list1 = new CallGraph();
                        list1.Date = "        ";
                        list1.Count = 0;
                        LogGraph.Add(list1);
                    }
                }
            }
            catch (Exception e)
            {
                // Errors are only logged; the collections keep whatever they had when the
                // exception happened.
                ErrorAnalytics.ErrorLogAnalytics(e, "LoadWebDetailsInAdminWebReportViewModel");
            }
        }
        #endregion
        #region property changed
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged only when at least one handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Stores value and notifies only when it differs by object.Equals, returning whether
        /// anything changed; CallerMemberName fills in the calling property's name.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value,
            [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value))
                return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        #endregion property changed

    }
}
