/*
 * Fetches a ranked list of call numbers and their counts for the current user and device from the
 * report service. It exposes the result to a view as two bindable collections: a full table in
 * CallList and a graph series in NumberGraphList, which is capped and padded to ten entries. The
 * Day, Week and Month commands each call LoadTopCallList with 1, 7 or 30 days and then restyle six
 * brushes so that exactly one range selector looks selected. LoadTopCallList replaces both
 * collections on every call and reads the user, device and service values from CommonSettings,
 * which must be filled before the view model is built. Failures are logged through ErrorAnalytics
 * rather than rethrown.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using System.Net;
using System.Web.Script.Serialization;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceCallUsageViewModel : INotifyPropertyChanged
    {
        #region properties
        /// <summary>
        /// Backing fields for the two lists; LoadTopCallList assigns new instances rather than
        /// clearing the old ones.
        /// </summary>
        private ObservableCollection<Call> _callList;
        private ObservableCollection<DNumberGraph> _numberGraphlist;
        /// <summary>
        /// The setter raises PropertyChanged without comparing to the old value, so each reload
        /// makes the view rebind to the new table.
        /// </summary>
        public ObservableCollection<Call> CallList
        {
            get
            {
                return _callList;
            }
            set
            {
                _callList = value;
                OnPropertyChanged("CallList");
            }
        }

        /// <summary>
        /// After a load that returns at least one result, this holds exactly ten entries: the first
        /// ten results, followed by blank padding.
        /// </summary>
        public ObservableCollection<DNumberGraph> NumberGraphList
        {
            get { return _numberGraphlist; }
            set
            {
                _numberGraphlist = value;
                OnPropertyChanged("NumberGraphList");
            }
        }

        /// <summary>
        /// These six brushes style the Day, Week and Month selectors. Each handler sets all six, so
        /// the chosen range gets the highlight background with white text and the other two get a
        /// transparent background with black text.
        /// </summary>
        public Brush DayForeGround
        {
            get { return _dayforeground; }
            set
            {
                _dayforeground = value;
                OnPropertyChanged("DayForeGround");
            }
        }
        public Brush WeekForeGround
        {
            get { return _weekforeground; }
            set
            {
                _weekforeground = value;
                OnPropertyChanged("WeekForeGround");
            }
        }
        public Brush MonthForeGround
        {
            get { return _monthforeground; }
            set
            {
                _monthforeground = value;
                OnPropertyChanged("MonthForeGround");
            }
        }
        public Brush DayBackground
        {
            get { return _daybackground; }
            set
            {
                _daybackground = value;
                OnPropertyChanged("DayBackground");
            }
        }
        public Brush MonthBackground
        {
            get { return _monthbackground; }
            set
            {
                _monthbackground = value;
                OnPropertyChanged("MonthBackground");
            }
        }

        public Brush WeekBackground
        {
            get { return _weekbackground; }
            set
            {
                _weekbackground = value;
                OnPropertyChanged("WeekBackground");
            }
        }
        /// <summary>
        /// Backing fields; until a range handler runs, the day and week backgrounds stay null.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;
        #endregion
        #region Constructor
        public DeviceCallUsageViewModel()
        {
            try
            {
                // Loads the 30-day range to match the month selector, which is styled as selected
                // below. LoadTopCallList catches its own exceptions, so a failed request does not
                // stop the commands from being created.
                LoadTopCallList(30);
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);

                // Written to the field rather than the property, so no PropertyChanged is raised;
                // no handler can be attached while the constructor runs, so a binding picks up the
                // value when it first reads it.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");

                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceCallUsageViewModel");
            }
        }

        /// <summary>
        /// Bound to the range selectors; none of the three handlers uses the command parameter.
        /// </summary>
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }

        /// <summary>
        /// Reloads with a 30-day range and then highlights the month selector. LoadTopCallList
        /// never lets an exception escape, so the styling changes even when the request failed.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadTopCallList(30);
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceCallUsageViewModel");
            }
        }

        /// <summary>
        /// Same sequence as OnLastMonth, with a 7-day range and the week selector highlighted.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopCallList(7);
                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceCallUsageViewModel");
            }
        }

        /// <summary>
        /// Same sequence, with a 1-day range and the day selector highlighted.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopCallList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceCallUsageViewModel");
            }
        }

        #endregion Constructor
        #region Method
        /// <summary>
        /// Queries the Top10Calls report for the last days days and rebuilds CallList and
        /// NumberGraphList from the reply. The request is synchronous, so the calling thread waits
        /// for the service.
        /// </summary>
        public void LoadTopCallList(int days)
        {
            try
            {
                int userid = CommonSettings.userInfo.userID;
                string token = CommonSettings.Reporttocken;
                string deviceid1 = CommonSettings.DeviceId;
                string username = CommonSettings.userInfo.username;
                // Both collections are replaced before the user check, so a user id of zero or
                // less leaves two empty lists and sends no request.
                CallList = new ObservableCollection<Model.Call>();
                NumberGraphList = new ObservableCollection<DNumberGraph>();
                if (userid > 0)
                {
                    string ReportServiceURI = CommonSettings.ReportBaseURI;
                    string function = "Top10Calls";
                    string appname = CommonSettings.ApplicationName;
                    string apikey = CommonSettings.ApiKey;

                    string responseString = "";
                    // The query string is built by plain concatenation without URL encoding, so
                    // the settings values and the device id must already be URL-safe; for example,
                    // days = 7 produces "&Range=7".
                    var webRequest = (HttpWebRequest)WebRequest.Create(ReportServiceURI + function + "?appname=" + appname + "&apikey=" + apikey + "&Userid=" + userid
                        + "&Range=" + days + "&Device=" + deviceid1);
                    // GetResponse blocks, and it throws WebException on a transport failure or an
                    // error status; the catch below logs it and leaves the freshly emptied
                    // collections in place.
                    var response = webRequest.GetResponse();
                    var stream = response.GetResponseStream();
                    var streamReader = new StreamReader(stream);
                    responseString = streamReader.ReadToEnd();
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    // The body must be a JSON array of Call objects; Count arrives as a string and
                    // is kept as a string for the table.
                    var DeviceUsages = js.Deserialize<List<Model.Call>>(responseString);
                    int nDeviceCount = DeviceUsages.Count;
                    // An empty array yields one placeholder row whose SINumber holds the localized
                    // no-record text. The graph list is not padded in this branch and stays empty.
                    if (nDeviceCount == 0)
                    {
                        Call objTopDevicesUsageModel = new Call();
                        objTopDevicesUsageModel.SINumber = LorroRen.Resources.No_record_found;
                        objTopDevicesUsageModel.Number = "";
                        objTopDevicesUsageModel.Count = "";
                        CallList.Add(objTopDevicesUsageModel);
                    }
                    else
                    {
                        for (int i = 0; i < nDeviceCount; i++)
                        {
                            Call objTopDevicesUsageModel = new Call();
                            DNumberGraph NumbergraphViewModel = new DNumberGraph();
                            // The rank is the 1-based position in the reply, so the order the
                            // service returns decides the ranking.
                            objTopDevicesUsageModel.SINumber = (i + 1).ToString();
                            objTopDevicesUsageModel.Number = DeviceUsages[i].Number;
                            NumbergraphViewModel.Number = DeviceUsages[i].Number;
                            objTopDevicesUsageModel.Count = DeviceUsages[i].Count;
                            // Convert.ToInt32 returns 0 for a null count and throws for text that
                            // is not a number or is out of range. Such an exception jumps to the
                            // catch, keeping the rows already added.
                            NumbergraphViewModel.Count = Convert.ToInt32(DeviceUsages[i].Count);
                            // Only the first ten results reach the graph, while the table gets all
                            // of them; for example, 15 results give 15 rows and 10 graph entries.
                            if (i < 10)
                            {
                                NumberGraphList.Add(NumbergraphViewModel);
                            }
                            CallList.Add(objTopDevicesUsageModel);
                        }
                        // Pads the graph to ten slots with zero-count entries whose label is only
                        // spaces. For example, 4 results give 4 real entries and 6 padding
                        // entries, with i running from 4 to 9.
                        for (int i = NumberGraphList.Count; i < 10; i++)
                        {
                            DNumberGraph NumbergraphViewModel = new DNumberGraph();
                            NumbergraphViewModel.Number = "          ";
                            NumbergraphViewModel.Count = 0;
                            NumberGraphList.Add(NumbergraphViewModel);
                        }
                    }
                }
            }
            catch (Exception Ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(Ex, "LoadTopCallListInDeviceCallUsageViewModel");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raises PropertyChanged for the given name and does nothing when no handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        /// <summary>
        /// Stores value and raises PropertyChanged only when object.Equals says it differs from
        /// storage, and returns whether anything changed. When called from a property setter,
        /// CallerMemberName supplies that property's name.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;
            storage = value;
            this.OnPropertyChanged(propertyName);
            return true;
        }
        #endregion
    }

    /// <summary>
    /// One graph entry: the number label and its count parsed to an integer.
    /// </summary>
    public class DNumberGraph
    {
        public string Number { get; set; }

        public int Count { get; set; }
    }
}
