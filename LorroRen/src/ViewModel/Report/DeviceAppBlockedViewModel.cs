/*
 * Loads the list of apps blocked on the current device for the signed-in user and exposes it as a
 * numbered table and a bar chart series. Three relay commands reload the 1, 7 or 30 day range and
 * then set the button brushes so the chosen range is highlighted. LoadTopAppBlockList fills the
 * new collections through their backing fields. The chart collection raises its change
 * notification only once, after it is filled and padded, while the table collection notifies as
 * soon as it is replaced. Requests are synchronous, and errors are logged through ErrorAnalytics
 * rather than thrown.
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
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using System.Windows.Media;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceAppBlockedViewModel:INotifyPropertyChanged
    {
        #region class variable
        /// <summary>
        /// Table rows; the same instance is reached through both AppList and _appList, so items
        /// added through either show up in the bound list.
        /// </summary>
        private ObservableCollection<Application> _appList;
        /// <summary>
        /// Chart points of app name and count; the list always holds at least ten entries after a
        /// load that reaches the padding step.
        /// </summary>
        private ObservableCollection<AdminDeviceReportViewModel.AppGraph> _appGraphlist;
        /// <summary>
        /// Brushes for the three range buttons, switched together by each command handler.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;

        #endregion
        #region public property 

        public ObservableCollection<Application> AppList
        {
            get { return _appList; }
            set { _appList = value; OnPropertyChanged("AppList"); }
        }
        /// <summary>
        /// The setter does not raise PropertyChanged; LoadTopAppBlockList raises it once, after the
        /// collection is fully built.
        /// </summary>
        public ObservableCollection<AdminDeviceReportViewModel.AppGraph> AppGraphList
        { get { return _appGraphlist; } set { _appGraphlist = value;} }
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
        public DeviceAppBlockedViewModel()
        {
            try
            {

                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);


                // Assigns the field directly before any binding exists; the week and day
                // backgrounds remain null until a command runs.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;

                // LoadTopAppBlockList traps its own exceptions, so the catch below covers only the
                // command and brush setup.
                LoadTopAppBlockList(30);
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "DeviceAppBlockedViewModel");
            }
        }

        /// <summary>
        /// Reloads 30 days and highlights the month button.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                // Runs before the brush changes and never throws out, so the highlight moves even
                // if the load failed.
                LoadTopAppBlockList(30);

                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "OnLastMonthInDeviceAppBlockedViewModel");
            }
        }

        /// <summary>
        /// Reloads 7 days and highlights the week button.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopAppBlockList(7);

                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "OnLastWeekInDeviceAppBlockedViewModel");
            }
        }

        /// <summary>
        /// Reloads 1 day and highlights the day button.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopAppBlockList(1);

                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "OnLastDayInDeviceAppBlockedViewModel");
            }
        }

        /// <summary>
        /// Requests the most-blocked apps for the current device over the given number of days and
        /// rebuilds AppList and AppGraphList.
        /// </summary>
        public void LoadTopAppBlockList(int days)
        {
            try
            {
                {
                    string token = CommonSettings.Reporttocken;
                    string deviceid = CommonSettings.DeviceId;
                    string username= CommonSettings.userInfo.username;
                    int userID = CommonSettings.userInfo.userID;
                    // AppList notifies immediately, but AppGraphList is swapped silently and
                    // announced only at the end of this method.
                    AppList = new ObservableCollection<Application>();
                    AppGraphList = new ObservableCollection<AdminDeviceReportViewModel.AppGraph>();
                    // With a user ID of 0 or less no request is made, but the padding below still
                    // gives the chart ten blank entries.
                    if (userID > 0)
                    {
                        string URI = CommonSettings.ReportBaseURI;
                        string functionname = "Top10AppsBlocked";

                        #region CF72
                        // The device ID from CommonSettings goes in the Device parameter, and days
                        // goes in Range.
                        var request = (HttpWebRequest)System.Net.WebRequest.Create(URI + functionname + "?appname=" + CommonSettings.ApplicationName + "&apikey=" + CommonSettings.ApiKey + "&Userid=" + userID + "&Range=" + days + "&Device=" + deviceid);
                        // Blocks until the server responds; a network or HTTP failure jumps to the
                        // catch.
                        var response = request.GetResponse();
                        string apptop10blockedresponse = new System.IO.StreamReader(response.GetResponseStream()).ReadToEnd();

                        System.Web.Script.Serialization.JavaScriptSerializer ser = new System.Web.Script.Serialization.JavaScriptSerializer();
                        List<Application> appList = new List<Application>();
                        // The empty list created above is replaced at once by the deserialized
                        // result, which can be null when the body is null.
                        appList = ser.Deserialize<List<Application>>(apptop10blockedresponse);
                        #endregion

                        if (appList != null)
                        {
                            int count = appList.Count;
                            // An empty result shows one row with the localized no-record text and
                            // blank name and count.
                            if (count == 0)
                            {
                                Application list = new Application();
                                list.SINumber = Resources.No_record_found;
                                list.AppName = "";
                                list.Count = "";

                                AppList.Add(list);
                            }
                            else
                            {
                                // Every returned app is added to both the table and the chart,
                                // with no cap on the count; rows are numbered from 1.
                                for (int i = 0; i < count; i++)
                                {
                                    Application list = new Application();
                                    AdminDeviceReportViewModel.AppGraph graph = new AdminDeviceReportViewModel.AppGraph();

                                    int isnumber = i + 1;

                                    #region sending list
                                    list.SINumber = isnumber.ToString();
                                    list.AppName = appList[i].AppName;
                                    graph.Name = appList[i].AppName;
                                    list.Count = appList[i].Count;
                                    // Convert.ToInt32 gives 0 for a null string and throws on
                                    // non-numeric text, which abandons the rest of the load.
                                    graph.Count = Convert.ToInt32(appList[i].Count);

                                    _appList.Add(list);
                                    _appGraphlist.Add(graph);


                                    #endregion

                                }
                            }
                        }
                    }
                    // Tops the chart up to ten entries with blank-named zero bars; with 4 apps, 6
                    // blanks are added. A longer list gets no padding.
                    for (int i = AppGraphList.Count; i < 10; i++)
                    {
                        AdminDeviceReportViewModel.AppGraph graph = new AdminDeviceReportViewModel.AppGraph();
                        graph.Name = "        ";
                        graph.Count = 0;
                        AppGraphList.Add(graph);
                    }
                    // The only notification for AppGraphList; if an exception skips it, the view
                    // stays bound to the previous collection.
                    OnPropertyChanged("AppGraphList");
                }
            }
            catch (Exception e)
            {
                // Logs the failure and leaves the partially built collections in place.
                ErrorAnalytics.ErrorLogAnalytics(e, "LoadTopAppBlockListInDeviceAppBlockedViewModel");
            }
        }
        #endregion


        #region property changed
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged when a handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Assigns and notifies only when the value differs under object.Equals, returning true in
        /// that case.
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
