/*
 * Backs a report listing the categories blocked most often for the signed-in user, as a ranked
 * table and as chart data, over the last 1, 7 or 30 days. The constructor and the three period
 * commands all call LoadTopCategoryBlockList. That method fetches JSON from the report service,
 * rebuilds CategoryList and CategoryGraphList, and pads the chart with blank entries. Each command
 * then restyles the period buttons, and every failure is logged through ErrorAnalytics instead of
 * being thrown.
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
    public class TopCategoryBlockedViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Ranked table rows. Every load assigns a new collection, so anything holding the old
        /// instance sees no updates.
        /// </summary>
        private  System.Collections.ObjectModel.ObservableCollection<Categories> _categoryList;
        private System.Collections.ObjectModel.ObservableCollection<CategoryGraph> _categoryGraphlist;

        /// <summary>
        /// Period button colours: the chosen period gets white text on the accent brush, and the
        /// other two get black text on transparent.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;
        /// <summary>
        /// These setters notify even when the same value is assigned again; SetProperty below is
        /// the form that skips equal values.
        /// </summary>
        public System.Collections.ObjectModel.ObservableCollection<Categories> CategoryList
        {
            get { return _categoryList; }
            set { _categoryList = value; OnPropertyChanged("CategoryList"); }
        }
        public System.Collections.ObjectModel.ObservableCollection<CategoryGraph> CategoryGraphList
        {
            get { return _categoryGraphlist; }
            set { _categoryGraphlist = value; OnPropertyChanged("CategoryGraphList"); }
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
        public TopCategoryBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);       
                // Month starts selected. Its background is written straight to the field, so no
                // change is raised for it, and the Day and Week backgrounds stay null until a
                // command runs.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                // The first fetch runs in the constructor, so creating the view model waits for
                // the report service to answer or fail.
                LoadTopCategoryBlockList(30);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "TopCategoryBlockedViewModel");
            }
        }
        private void OnLastMonth(object obj)
        {
            try
            {
                // The load comes first and logs its own errors, so the buttons are still restyled
                // when the fetch fails.
                LoadTopCategoryBlockList(30);
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopCategoryBlockedViewModel");
            }
        }
        private void OnLastWeek(object obj)
        {
            try
            {
                LoadTopCategoryBlockList(7);
                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopCategoryBlockedViewModel");
            }
        }
        private void OnLastDay(object obj)
        {
            try
            {
                LoadTopCategoryBlockList(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;
                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopCategoryBlockedViewModel");
            }
        }
        /// <summary>
        /// days is sent unchanged as the Range query value; the callers here pass 1, 7 or 30.
        /// </summary>
        public void LoadTopCategoryBlockList(int days)
        {
            try
            {
                string userName = CommonSettings.userInfo.username;
                int userID = CommonSettings.userInfo.userID;
                // Both collections are emptied first, so a skipped or failed fetch never leaves
                // the previous period's rows on screen.
                CategoryList = new System.Collections.ObjectModel.ObservableCollection<Categories>();
                CategoryGraphList = new System.Collections.ObjectModel.ObservableCollection<CategoryGraph>();
                // With a userID of 0 or below no request is sent: the table stays empty and the
                // chart holds only the 20 blank entries added below.
                if (userID > 0)
                {
                    string baseURI = CommonSettings.ReportBaseURI;
                    string action = "Top10CategoriesBlocked";
                    string appName = CommonSettings.ApplicationName;
                    string apiKey = CommonSettings.ApiKey;
                    // The URL is built by plain concatenation with Device sent empty; for example,
                    // userID 42 and days 7 end in ...&Userid=42&Range=7&Device=.
                    string siteURL = baseURI + action + "?appname=" + appName + "&apikey=" + apiKey + "&Userid=" + userID + "&Range=" + days + "&Device=";
                    HttpWebRequest req = (HttpWebRequest)WebRequest.Create(siteURL);
                    // GetResponse blocks the calling thread. An HTTP error status makes it throw a
                    // WebException, which the catch below logs.
                    var response = req.GetResponse();
                    var streamResponse = response.GetResponseStream();
                    var streamRead = new System.IO.StreamReader(streamResponse);
                    var DResult = streamRead.ReadToEnd();
                    JavaScriptSerializer serializer = new JavaScriptSerializer();
                    // Array items are mapped onto Categories by property name. A JSON null gives a
                    // null list and skips both the table and chart fill.
                    List<Categories> appList = serializer.Deserialize<List<Categories>>(DResult);
                    if (appList != null)
                    {
                        int rowCount = appList.Count;
                        // An empty array gives one placeholder row whose rank column holds the
                        // localized no-records text; the chart gets no real entries.
                        if (rowCount == 0)
                        {
                            Categories categories = new Categories();
                            categories.SINumber = LorroRen.Resources.No_record_found;
                            categories.Category = ("");
                            categories.Count = ("");
                            CategoryList.Add(categories);
                        }
                        else
                        {
                            // Server order is kept and rank is the 1-based position, so the third
                            // item gets SINumber "3".
                            for (int z = 0; z < rowCount; z++)
                            {
                                Categories categories = new Categories();
                                CategoryGraph categorygraph = new CategoryGraph();
                                categories.SINumber = (z + 1).ToString();
                                categories.Category = (appList[z].Category);
                                categorygraph.Name = (appList[z].Category);
                                categories.Count = appList[z].Count;
                                // Count is a string. Convert.ToInt32 returns 0 for null but throws
                                // on non-numeric text, which stops the loop midway and skips the
                                // padding.
                                categorygraph.Count = Convert.ToInt32(appList[z].Count);
                                CategoryList.Add(categories);
                                CategoryGraphList.Add(categorygraph);
                            }
                        }
                    }
                }
                // Pads the chart to at least 20 zero-count items named with spaces. For example, 3
                // returned categories add 17 blanks, while 25 add none and all 25 stay.
                for (int i = CategoryGraphList.Count; i < 20; i++)
                {
                    CategoryGraph categoryGraph = new CategoryGraph();
                    categoryGraph.Name = "           ";
                    categoryGraph.Count = 0;
                    CategoryGraphList.Add(categoryGraph);
                }
                // Raised again after padding so bindings re-read the finished list, on top of the
                // collection events fired by each Add.
                OnPropertyChanged("CategoryGraphList");
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopCategoryBlockListInTopCategoryBlockedViewModel");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Returns false without notifying when value Equals the stored one. Otherwise it stores
        /// the value and notifies under the calling property's name.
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
        /// Chart item: Name comes from the response's Category, and Count is that row's count as an
        /// integer.
        /// </summary>
        public class CategoryGraph
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }
    }
}
