/*
 * Backs a report of the groups blocked most often for the signed-in user, as a ranked table plus
 * chart data, for the last 1, 7 or 30 days. The constructor and the period commands go through
 * LoadTopGroupBlockList. That method queries the report service, rebuilds GroupList and
 * GroupGraphList from the JSON reply, and pads the chart with blank items. After each reload the
 * handler moves the button highlight to the chosen period, and errors are logged through
 * ErrorAnalytics, not rethrown.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Report
{
    public class TopGroupsBlockedViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Ranked table rows. Every load assigns a new collection, so only bindings that go through
        /// GroupList see fresh data.
        /// </summary>
        private System.Collections.ObjectModel.ObservableCollection<Group> _groupList;
        private System.Collections.ObjectModel.ObservableCollection<GroupGraph> _groupGraphlist;

        /// <summary>
        /// Button colours for the three periods: white on the accent brush for the active one, and
        /// black on transparent for the rest.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;
        
        /// <summary>
        /// Setters raise PropertyChanged on every assignment, equal or not; SetProperty below
        /// checks for equality first.
        /// </summary>
        public System.Collections.ObjectModel.ObservableCollection<Group> GroupList
        {
            get { return _groupList; }
            set { _groupList = value; OnPropertyChanged("GroupList"); }
        }
        public System.Collections.ObjectModel.ObservableCollection<GroupGraph> GroupGraphList
        {
            get { return _groupGraphlist; }
            set { _groupGraphlist = value; OnPropertyChanged("GroupGraphList"); }
        }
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
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }
        public TopGroupsBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);
                // Month starts active. Writing the field skips notification, and the Day and Week
                // backgrounds stay null until a command assigns them.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                // Loading here makes construction wait on the report service call.
                LoadTopGroupBlockList(30);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "TopGroupsBlockedViewModel");
            }
        }
        private void OnLastMonth(object obj)
        {
            try
            {
                // The load catches and logs its own errors, so the restyle below happens even
                // after a failed fetch.
                LoadTopGroupBlockList(30);
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopGroupsBlockedViewModel");
            }
        }
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopGroupBlockList(7);
                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopGroupsBlockedViewModel");
            }
        }
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopGroupBlockList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopGroupsBlockedViewModel");
            }
        }
        /// <summary>
        /// days becomes the Range query value as-is; the callers here pass only 1, 7 and 30.
        /// </summary>
        public void LoadTopGroupBlockList(int days)
        {
            try
            {
                string userName = CommonSettings.userInfo.username;
                int userID = CommonSettings.userInfo.userID;
                // Both lists start empty before any fetch, so no earlier period's rows survive a
                // skipped or failed request.
                GroupList = new System.Collections.ObjectModel.ObservableCollection<Group>();
                GroupGraphList = new System.Collections.ObjectModel.ObservableCollection<GroupGraph>();
                // A userID of 0 or below sends nothing, leaving an empty table and 20 blank chart
                // items.
                if (userID > 0)
                {
                    string baseURI = CommonSettings.ReportBaseURI;
                    // Group data is requested from the Top10SettingsBlocked action, and each
                    // item's name comes from SettingName.
                    string action = "Top10SettingsBlocked";
                    string appName = CommonSettings.ApplicationName;
                    string apiKey = CommonSettings.ApiKey;
                    // Built by concatenation with an empty Device; for example, userID 42 and days
                    // 1 end in &Userid=42&Range=1&Device=.
                    string siteURL = baseURI + action + "?appname=" + appName + "&apikey=" + apiKey + "&Userid=" + userID + "&Range=" + days + "&Device=";
                    HttpWebRequest req = (HttpWebRequest)WebRequest.Create(siteURL);
                    // Blocks the calling thread until the reply arrives. An error status throws a
                    // WebException, which the final catch logs.
                    var response = req.GetResponse();
                    var streamResponse = response.GetResponseStream();
                    var streamRead = new System.IO.StreamReader(streamResponse);
                    var DResult = streamRead.ReadToEnd();
                    JavaScriptSerializer serializer = new JavaScriptSerializer();
                    // Array items are mapped onto Group by property name. A JSON null skips both
                    // fills, and only padding follows.
                    List<Group> appList = serializer.Deserialize<List<Group>>(DResult);
                    if (appList != null)
                    {
                        int rowCount = appList.Count;
                        // An empty array leaves one placeholder row carrying the localized
                        // no-records text in the rank column, with no real chart items.
                        if (rowCount == 0)
                        {
                            Group group = new Group();
                            group.SINumber = LorroRen.Resources.No_record_found;
                            group.SettingName = ("");
                            group.Count = ("");
                            GroupList.Add(group);
                        }
                        else
                        {
                            for (int z = 0; z < rowCount; z++)
                            {
                                Group topGroupsBlocked = new Group();
                                GroupGraph groupGraph = new GroupGraph();
                                // Rank is the 1-based index in server order, so the fifth group
                                // gets "5".
                                topGroupsBlocked.SINumber = (z + 1).ToString();
                                topGroupsBlocked.SettingName = (appList[z].SettingName);
                                groupGraph.Name = (appList[z].SettingName);
                                topGroupsBlocked.Count = appList[z].Count;
                                // Convert.ToInt32 maps a null Count to 0 but throws on non-numeric
                                // text, which stops the loop with earlier rows kept and no
                                // padding.
                                groupGraph.Count = Convert.ToInt32(appList[z].Count);
                                GroupList.Add(topGroupsBlocked);
                                GroupGraphList.Add(groupGraph);
                            }
                        }
                    }
                }
                // Pads the chart to at least 20 zero-count items labelled with spaces. For
                // example, 8 groups add 12 blanks, while 30 add none and all 30 remain.
                for (int i = GroupGraphList.Count; i < 20; i++)
                {
                    GroupGraph groupGraph = new GroupGraph();
                    groupGraph.Name = "           ";
                    groupGraph.Count = 0;
                    GroupGraphList.Add(groupGraph);
                }
                // Raised again once padding is done so bindings pick up the finished list.
                OnPropertyChanged("GroupGraphList");
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopGroupBlockListInTopGroupsBlockedViewModel");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Returns false and stays silent when value Equals the stored one. Otherwise it assigns
        /// the value and notifies under the caller's property name.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] String propertyName = null)
        {
            if (Equals(storage, value))
            {
                return false;
            }
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        /// <summary>
        /// Chart item: Name comes from SettingName, and Count is the response's Count as an
        /// integer.
        /// </summary>
        public class GroupGraph
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }
    }
}
