/*
 * Fetches the numbers most often blocked on a device over the last 1, 7 or 30 days from the
 * Top10Blocked report. It exposes them as numbered rows in CallBlockList and as graph points in
 * NumberBlockList. The range commands reload through LoadTopCallBlockList and then move the
 * highlight to the chosen selector; the constructor starts on 30 days. For a positive user id the
 * graph list is padded with blank zero-count points up to ten, so a short or empty result still
 * fills ten slots. Request settings come from CommonSettings, and failures are logged through
 * ErrorAnalytics instead of reaching the view.
 */
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Windows.Media;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceCallBlockedViewModel : INotifyPropertyChanged
    {

        /// <summary>
        /// Backing list of table rows. The load adds to it through this field, so those additions
        /// raise only the collection's own change events, not a CallBlockList property change.
        /// </summary>
        private ObservableCollection<Call> _callList;

        /// <summary>
        /// Selector brushes. The chosen range gets the highlight background and a white foreground;
        /// the others get transparent and black.
        /// </summary>
        private Brush _dayforeground, _weekforeground, _monthforeground, _daybackground, _monthbackground, _weekbackground;
        /// <summary>
        /// Graph points behind NumberBlockList, filled and padded through this field during a load.
        /// </summary>
        private ObservableCollection<TopCallsBlockedViewModel.NumberGraph> _numberGraphlist;

        public ObservableCollection<Call> CallBlockList
        {
            get
            {
                return _callList;
            }
            set
            {
                _callList = value;
                OnPropertyChanged("CallBlockList");
            }

        }
        public ObservableCollection<TopCallsBlockedViewModel.NumberGraph> NumberBlockList
        {
            get
            {
                return _numberGraphlist;
            }
            set
            {
                _numberGraphlist = value;
                OnPropertyChanged("NumberBlockList");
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
        /// Creates the commands, marks the month selector as chosen and loads 30 days. The day and
        /// week backgrounds stay null until a command assigns them.
        /// </summary>
        public DeviceCallBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);

                _monthbackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                LoadTopCallBlockList(30);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceCallBlockedViewModel");
            }

        }
        /// <summary>
        /// Reloads 30 days, then highlights the month selector. The load swallows its own errors,
        /// so this catch only covers the brush conversion and setters.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
                LoadTopCallBlockList(30);
                MonthBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceCallBlockedViewModel");
            }
        }
        /// <summary>
        /// Works like OnLastMonth, but for a 7-day range with the week selector highlighted.
        /// </summary>
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopCallBlockList(7);
                WeekBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceCallBlockedViewModel");
            }
        }
        /// <summary>
        /// Works like OnLastMonth, but for a 1-day range with the day selector highlighted.
        /// </summary>
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopCallBlockList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)(new BrushConverter().ConvertFromString("#4FDAA0"));
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceCallBlockedViewModel");
            }
        }
        /// <summary>
        /// Replaces both collections. Then, for a positive user id, it requests the blocked-number
        /// report for the given number of days and copies each entry into a numbered row and a
        /// graph point. For a user id of zero or less nothing is requested, and both collections
        /// stay empty without padding. A failed request or a non-numeric count is logged and keeps
        /// the rows added before it.
        /// </summary>
        public void LoadTopCallBlockList(int days)
        {
            try
            {
                string token = Common.CommonSettings.Reporttocken;
                string username = Common.CommonSettings.userInfo.username;
                int uids = Common.CommonSettings.userInfo.userID;
                string deviceId = Common.CommonSettings.DeviceId;
                // Assigned through the properties so that bindings switch to the new lists before
                // the loop adds to them through the fields.
                CallBlockList = new ObservableCollection<Call>();
                NumberBlockList = new ObservableCollection<TopCallsBlockedViewModel.NumberGraph>();

                if (uids > 0)
                {
                    var appuri = Common.CommonSettings.ReportBaseURI;
                    var appapi = "Top10Blocked";
                    string appnames = Common.CommonSettings.ApplicationName;
                    string api = Common.CommonSettings.ApiKey;
                    // The query carries application name, key, user id, Range in days and device
                    // id; the request object is created on this same line.
                    var appreq = appuri + appapi + "?appname=" + appnames + "&apikey=" + api + "&Userid=" + uids + "&Range=" + days+ "&Device=" + deviceId; WebRequest appnames1 = WebRequest.Create(appreq);
                    WebResponse response = appnames1.GetResponse();
                    string res = new System.IO.StreamReader(response.GetResponseStream()).ReadToEnd();
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    System.Collections.Generic.List<Call> list = new System.Collections.Generic.List<Call>();
                    // The empty list created just above is replaced by the deserialized result,
                    // which may be null; in that case only the padding below runs.
                    list = js.Deserialize<System.Collections.Generic.List<Call>>(res);
                    if (list != null)
                    {
                        int count = list.Count;
                        if (count != 0)
                        {
                            for (int i = 0; i < count; i++)
                            {
                                Call ADCTop10Blk = new Call();
                                TopCallsBlockedViewModel.NumberGraph BlockGraph = new TopCallsBlockedViewModel.NumberGraph();
                                // Serial numbers are 1-based in service order, so the first entry
                                // gets "1".
                                ADCTop10Blk.SINumber = (i + 1).ToString();
                                ADCTop10Blk.Number = list[i].Number;
                                BlockGraph.Number = list[i].Number;
                                ADCTop10Blk.Count = list[i].Count;
                                // Convert.ToInt32 maps a null count to 0 and throws on non-numeric
                                // text, which ends the load through the catch.
                                BlockGraph.Count = Convert.ToInt32(list[i].Count);
                                _numberGraphlist.Add(BlockGraph);
                                _callList.Add(ADCTop10Blk);

                            }
                        }
                        else
                        {
                            // An empty result gives one placeholder row with the localized
                            // no-record text in the serial column; the graph gets only the padding
                            // below.
                            Call a = new Call();
                            a.SINumber = LorroRen.Resources.No_record_found;
                            a.Number = "";
                            a.Count = "";
                            CallBlockList.Add(a);
                        }
                    }
                    // Pads the graph to ten points, each with a blank label and a count of 0.
                    // Three returned numbers get seven padding points and an empty result gets
                    // ten; twelve returned numbers get none, and the graph keeps all twelve.
                    for (int i = _numberGraphlist.Count; i < 10; i++)
                    {
                        TopCallsBlockedViewModel.NumberGraph BlockGraph = new TopCallsBlockedViewModel.NumberGraph();
                        BlockGraph.Number = "         ";
                        BlockGraph.Count = 0;
                        _numberGraphlist.Add(BlockGraph);
                    }
                }
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopCallBlockListInDeviceCallBlockedViewModel");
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
        /// whether it changed. The property name comes from CallerMemberName.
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
