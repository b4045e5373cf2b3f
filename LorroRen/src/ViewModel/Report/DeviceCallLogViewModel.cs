/*
 * Loads per-day call counts for a device over the last 1, 7 or 30 days from the CallsPerDay
 * report. It shows them as a dated table in CallData and as two graphs: LogGraph for logged calls
 * and BlockGraph for blocked ones. The range commands reload through LoadCallLog and then move the
 * highlight to the chosen selector; the constructor starts on 30 days. The graphs take at most the
 * first ten returned days and are padded to ten with blank zero-count points. Request settings
 * come from CommonSettings, and failures are logged through ErrorAnalytics.
 */
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Windows.Media;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceCallLogViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// One row per returned day with a 1-based serial number, or a single placeholder row when
        /// the service returns no days.
        /// </summary>
        private ObservableCollection<ReportData> _calldata;
        /// <summary>
        /// Log and block points are added in pairs with the same date, so after a complete load
        /// both graphs have the same length and labels.
        /// </summary>
        private ObservableCollection<CallGraph> _loggraph, _blockgraph;
        /// <summary>
        /// Selector brushes. The chosen range gets the highlight background and a white foreground;
        /// the others get transparent and black.
        /// </summary>
        private Brush _dayforeground, _weekforeground, _monthforeground, _daybackground, _monthbackground, _weekbackground;
        public ObservableCollection<ReportData> CallData
        {
            get { return _calldata; }
            set
            {
                _calldata = value;
                OnPropertyChanged("CallData");
            }
        }
        public ObservableCollection<CallGraph> LogGraph
        {
            get { return _loggraph; }
            set
            {
                _loggraph = value;
                OnPropertyChanged("LogGraph");
            }
        }
        public ObservableCollection<CallGraph> BlockGraph
        {
            get { return _blockgraph; }
            set
            {
                _blockgraph = value;
                OnPropertyChanged("BlockGraph");
            }
        }
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }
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
        /// Loads the 30-day data before the commands exist. LoadCallLog catches its own errors, so
        /// command creation and selector colors still follow a failed load. The day and week
        /// backgrounds stay null until a command sets them.
        /// </summary>
        public DeviceCallLogViewModel()
        {
            try
            {
                LoadCallLog(30);
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);

                _monthbackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceCallLogViewModel");
            }

        }
        /// <summary>
        /// Reloads 30 days, then highlights the month selector; this catch only covers the brush
        /// work, because the load handles its own errors.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadCallLog(30);
                MonthBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceCallLogViewModel");
            }
        }
        /// <summary>
        /// Works like OnLastMonth, but for a 7-day range with the week selector highlighted.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadCallLog(7);
                WeekBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceCallLogViewModel");
            }
        }
        /// <summary>
        /// Works like OnLastMonth, but for a 1-day range with the day selector highlighted.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadCallLog(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceCallLogViewModel");
            }
        }

        /// <summary>
        /// Replaces all three collections, then requests CallsPerDay for the given number of days.
        /// It fills the table with every returned day and the graphs with the first ten. The
        /// request is sent whatever the user id is. An exception is logged and keeps whatever was
        /// added before it.
        /// </summary>
        private void LoadCallLog(int day)
        {
            try
            {
                CallData = new ObservableCollection<ReportData>();
                LogGraph = new ObservableCollection<CallGraph>();
                BlockGraph = new ObservableCollection<CallGraph>();
                string token = Common.CommonSettings.Reporttocken;
                string username = Common.CommonSettings.userInfo.username;
                int uids = Common.CommonSettings.userInfo.userID;
                string deviceId = Common.CommonSettings.DeviceId;
                int Range = day;
                // The query carries application name, key, user id, Range in days and device id.
                string RestUrl = Common.CommonSettings.ReportBaseURI + "CallsPerDay" + "?appname="+Common.CommonSettings.ApplicationName+"&apikey="+Common.CommonSettings.ApiKey+"&Userid=" + uids + "&Range=" + Range + "&Device=" + deviceId;
                HttpWebRequest webRequest = (HttpWebRequest)WebRequest.Create(RestUrl);
                WebResponse Sresponse = webRequest.GetResponse();
                System.IO.StreamReader respStreamReader = new System.IO.StreamReader(Sresponse.GetResponseStream());
                string res = respStreamReader.ReadToEnd();
                // The reader is closed once the whole body has been read into res.
                respStreamReader.Close();
                JavaScriptSerializer js = new JavaScriptSerializer();

                System.Collections.Generic.List<ReportData> list = js.Deserialize<System.Collections.Generic.List<ReportData>>(res);
                if (list != null)
                {
                    int count = list.Count;
                    // An empty result gives one placeholder row with the localized no-record text;
                    // the graphs then get only the padding below.
                    if (count == 0)
                    {
                        ReportData CS = new ReportData();
                        CS.SINumber = LorroRen.Resources.No_record_found;
                        CS.BlockedCount = "";
                        CS.LogCount = "";
                        CS.LogDate = "";
                        CallData.Add(CS);
                    }
                    else
                    {
                        for (int i = 0; i < count; i++)
                        {
                            ReportData CS = new ReportData();
                            CS.SINumber = (i + 1).ToString();
                            CS.BlockedCount = list[i].BlockedCount;
                            CS.LogCount = list[i].LogCount;
                            // Keeps the first ten characters of LogDate as the shown date. A
                            // shorter string makes Substring throw, which ends the load through
                            // the catch with the rows added so far.
                            CS.LogDate = list[i].LogDate.Substring(0, 10);
                            CallData.Add(CS);
                            // Only the first ten entries in service order reach the graphs: with
                            // fourteen days returned, the table has fourteen rows and each graph
                            // ten points.
                            if (i < 10)
                            {
                                CallGraph ADCGraphBlk = new CallGraph();
                                ADCGraphBlk.Date = list[i].LogDate.Substring(0, 10);
                                // Convert.ToInt32 maps a null count to 0 and throws on non-numeric
                                // text, which ends the load.
                                ADCGraphBlk.Count = Convert.ToInt32(list[i].BlockedCount);
                                BlockGraph.Add(ADCGraphBlk);
                                CallGraph ADCGraphLog = new CallGraph();
                                ADCGraphLog.Date = list[i].LogDate.Substring(0, 10);
                                ADCGraphLog.Count = Convert.ToInt32(list[i].LogCount);
                                LogGraph.Add(ADCGraphLog);
                            }
                        }

                    }
                }
                // Pads both graphs, counting from BlockGraph's length up to ten, with blank labels
                // and a count of 0. Four returned days give six padding pairs. This also runs when
                // deserialization returned null.
                for (int i = BlockGraph.Count; i < 10; i++)
                {
                    CallGraph BGraph = new CallGraph();
                    BGraph.Date = "         ";
                    BGraph.Count = 0;
                    BlockGraph.Add(BGraph);
                    CallGraph LGraph = new CallGraph();
                    LGraph.Date = "        ";
                    LGraph.Count = 0;
                    LogGraph.Add(LGraph);
                }


            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadCallLogInDeviceCallLogViewModel");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        void OnPropertyChanged(string propertyName)
        {
            // The handler is copied first, so a subscriber removed on another thread between the
            // check and the call cannot cause a null invocation.
            var changed = PropertyChanged;
            if (changed != null)
                changed.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Assigns and notifies only when object.Equals reports a different value, and returns
        /// whether it changed. The property name defaults to the caller's name.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value))
                return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }

}
