/*
 * Fetches a user's most-used SMS numbers from the report service for a range of days and exposes
 * them as a table list and a chart list for data binding. The three commands each reload the data
 * for 1, 7 or 30 days and then move the highlight between the Day, Week and Month buttons by
 * swapping their foreground and background brushes. LoadTopSMSList builds new collections on every
 * call, reads the user and service settings from CommonSettings, and raises change notifications
 * so bound views pick up the new instances. The constructor loads the 30-day range, so the month
 * view is filled before any command runs.
 */
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using LorroRen;
using LorroRen.Common;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Windows.Media;

namespace BeldaZo.ViewModel.Report
{
    public class TopSMSUsageViewModel : INotifyPropertyChanged
    {
        #region Variable declaration
        /// <summary>
        /// Table rows, replaced by a new collection on each load instead of being cleared.
        /// </summary>
        private ObservableCollection<SMS> _smsList;
        /// <summary>
        /// Chart points with integer counts; set to null when the server returns no rows.
        /// </summary>
        private ObservableCollection<SMSGraph> _smsGraphlist;
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;

        #endregion
        #region Properties
        public ObservableCollection<SMS> SMSList
        {
            get { return _smsList; }
            set { _smsList = value; OnPropertyChanged("SMSList"); }
        }
        /// <summary>
        /// The setter raises no notification; LoadTopSMSList raises "SMSGraphList" itself once the
        /// collection has been filled or set to null.
        /// </summary>
        public ObservableCollection<SMSGraph> SMSGraphList
        {
            get { return _smsGraphlist; }
            set { _smsGraphlist = value; }
        }

        /// <summary>
        /// Each range button has a foreground and a background brush: the selected range gets the
        /// highlight background with white text, and the other two get a transparent background
        /// with black text.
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
        /// Bound commands; their parameter is ignored, and each one reloads the list for its range
        /// before restyling the buttons.
        /// </summary>
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }
        #endregion

        #region Constructor
        public TopSMSUsageViewModel()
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
                LoadTopSMSList(30);
            }
            catch (Exception ex)
            {
                // Setup errors are logged and swallowed, so the view model is still created.
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopSMSUsageViewModel");
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Reloads for 30 days, then highlights Month. LoadTopSMSList logs its own failures, so the
        /// buttons restyle even when the fetch failed, and this catch only sees errors from the
        /// brush steps.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadTopSMSList(30);
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopSMSUsageViewModel");
            }
        }
        /// <summary>
        /// Same steps as OnLastMonth with a 7-day range and the Week button highlighted.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopSMSList(7);
                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopSMSUsageViewModel");
            }
        }
        /// <summary>
        /// Same steps as OnLastMonth with a 1-day range and the Day button highlighted.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopSMSList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopSMSUsageViewModel");
            }
        }
        /// <summary>
        /// Requests the top SMS numbers for the last days days and rebuilds SMSList and
        /// SMSGraphList from the reply. Both collections are replaced before the request, so a
        /// request that throws leaves them empty; the exception is logged here and not rethrown.
        /// </summary>
        public void LoadTopSMSList(int days)
        {
            try
            {
                string username = CommonSettings.userInfo.username;
                int userid = CommonSettings.userInfo.userID;
                SMSList = new ObservableCollection<SMS>();
                SMSGraphList = new ObservableCollection<SMSGraph>();
                // A user id of 0 or less skips the request; the lists stay empty and only the
                // graph notification below is raised.
                if (userid > 0)
                {
                    #region New Top Site Usage
                    var reportBaseUrl = CommonSettings.ReportBaseURI;
                    string APPLICATIONNAME = CommonSettings.ApplicationName;
                    string ApiKey = CommonSettings.ApiKey;
                    // Query for the Top10SMS endpoint: application name, API key, user id and
                    // Range set to the day count, with Device left empty. For days = 7 the query
                    // ends in "&Range=7&Device=".
                    var url = reportBaseUrl + "Top10SMS" + "?appname=" + APPLICATIONNAME + "&apikey=" + ApiKey + "&Userid=" + userid + "&Range=" + days + "&Device=";
                    var httpWebRequest = (HttpWebRequest)WebRequest.Create(url);
                    // Synchronous call: the caller, including a command run from the view, waits
                    // until the response arrives or the request throws.
                    var httpResponse = httpWebRequest.GetResponse();
                    var streamReader = new StreamReader(httpResponse.GetResponseStream());
                    var result = streamReader.ReadToEnd();
                    var serializer = new JavaScriptSerializer();
                    // The JSON array is mapped onto SMS objects by property name; a reply of null
                    // gives a null list and no rows are added.
                    var newtest = serializer.Deserialize<System.Collections.Generic.List<SMS>>(result);
                    if (newtest != null)
                    {
                        var sms = newtest.Count;
                        // An empty reply shows one placeholder row whose rank column holds the
                        // localized no-records text, and clears the chart by setting its list to
                        // null.
                        if (sms == 0)
                        {
                            SMS sml = new SMS();
                            sml.SINumber = Resources.No_records_found;
                            sml.Number = "";
                            sml.Count = "";
                            SMSList.Add(sml);
                            SMSGraphList = null;
                        }
                        else
                        {
                            // Rank follows the reply order: the first entry becomes "1", the fifth
                            // "5".
                            for (int i = 0; i < sms; i++)
                            {
                                SMS sml = new SMS();
                                SMSGraph smsGraph = new SMSGraph();
                                int sno = i + 1;
                                sml.SINumber = sno.ToString();
                                sml.Number = newtest[i].Number;
                                smsGraph.Number = newtest[i].Number;
                                sml.Count = newtest[i].Count;
                                // The table keeps the count string as received, but the chart
                                // needs a number. Convert.ToInt32 turns null into 0 and throws on
                                // non-numeric text, which ends the loop with only the earlier rows
                                // added and skips the notification below.
                                smsGraph.Count = Convert.ToInt32(newtest[i].Count);
                                SMSList.Add(sml);
                                SMSGraphList.Add(smsGraph);
                            }
                        }
                    }
                    #endregion
                }
                // Raised here instead of in the setter so the chart rebinds after its rows are
                // added, or after its list was set to null.
                OnPropertyChanged("SMSGraphList");
            }
            catch (Exception ex)
            { ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopSMSListInTopSMSUsageViewModel"); }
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
        /// it differs by Equals, returning whether it changed. The properties above write their
        /// fields directly and notify on every set instead.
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
        /// Chart point: the number as its label and the count converted to int, so the chart gets a
        /// numeric value.
        /// </summary>
        public class SMSGraph
        {
            public string Number { get; set; }
            public int Count { get; set; }
        }
    }
}
