/*
 * Fetches the categories blocked most often for the current user and device from the report
 * service. It exposes them as a ranked table in CategoryList and as a graph series in
 * CategoryGraphList, which a completed load pads to at least twenty entries. The Day, Week and
 * Month commands reload with a range of 1, 7 or 30 days and restyle six brushes so that one range
 * selector looks selected. LoadTopCategoryBlockList replaces both collections on each call and
 * reads the user, device and service values from CommonSettings. Failures are logged through
 * ErrorAnalytics rather than rethrown.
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
using static BeldaZo.ViewModel.Report.TopCategoryBlockedViewModel;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceCategoryBlockedViewModel : INotifyPropertyChanged
    {
        #region properties
        /// <summary>
        /// Backing fields; LoadTopCategoryBlockList assigns new instances rather than clearing the
        /// existing ones.
        /// </summary>
        private ObservableCollection<Categories> _categoryList;
        private ObservableCollection<CategoryGraph> _categoryGraphlist;
        /// <summary>
        /// The setter raises PropertyChanged unconditionally, which is how a reload makes the view
        /// switch to the new table.
        /// </summary>
        public ObservableCollection<Categories> CategoryList
        {
            get
            {
                return _categoryList;
            }
            set
            {
                _categoryList = value;
                OnPropertyChanged("CategoryList");
            }
        }

        /// <summary>
        /// Graph series; after a load that completes without an exception, it holds the larger of
        /// 20 and the result count, with real entries first.
        /// </summary>
        public ObservableCollection<CategoryGraph> CategoryGraphList
        {
            get { return _categoryGraphlist; }
            set
            {
                _categoryGraphlist = value;
                OnPropertyChanged("CategoryGraphList");
            }
        }
        #region colorchanges
        /// <summary>
        /// Each range handler sets all six brushes: the chosen range gets the highlight background
        /// with white text, and the other two get transparent backgrounds with black text.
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
        /// Backing fields; the day and week backgrounds stay null until a range handler runs.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;
        private Brush _monthforeground;
        private Brush _daybackground;
        private Brush _monthbackground;
        private Brush _weekbackground;
        #endregion
        #endregion
        #region Constructor
        /// <summary>
        /// Builds the commands and the month-selected styling before the initial 30-day load. The
        /// load catches its own errors, so the catch here only sees failures in the setup steps.
        /// </summary>
        public DeviceCategoryBlockedViewModel()
        {
            try
            {
                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);

                // Written to the field rather than the property, so no notification is raised; no
                // handler can be attached yet, and a binding reads the value when it attaches.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");

                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;
                // Runs last, so the view model is fully styled even if the report request fails.
                LoadTopCategoryBlockList(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceCategoryBlockedViewModel");
            }
        }

        /// <summary>
        /// Bound to the range selectors; none of the handlers uses the command parameter.
        /// </summary>
        public RelayCommand<object> LastDay { get; set; }
        public RelayCommand<object> LastWeek { get; set; }
        public RelayCommand<object> LastMonth { get; set; }

        /// <summary>
        /// Reloads 30 days and then highlights the month selector. Because the load swallows its
        /// errors, the styling changes even when no data arrived.
        /// </summary>
        private void OnLastMonth(object obj)
        {
            try
            {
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInDeviceCategoryBlockedViewModel");
            }
        }

        /// <summary>
        /// Same sequence as OnLastMonth, with a 7-day range and the week selector highlighted.
        /// </summary>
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInDeviceCategoryBlockedViewModel");
            }
        }

        /// <summary>
        /// Same sequence, with a 1-day range and the day selector highlighted.
        /// </summary>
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInDeviceCategoryBlockedViewModel");
            }
        }

        #endregion Constructor
        #region Method
        /// <summary>
        /// Queries the Top10CategoriesBlocked report for the last days days and rebuilds both
        /// collections. The call is synchronous and blocks the calling thread until the reply is
        /// read.
        /// </summary>
        public void LoadTopCategoryBlockList(int days)
        {
            try
            {
                string token = CommonSettings.Reporttocken;
                string deviceid = CommonSettings.DeviceId;
                string username = CommonSettings.userInfo.username;
                int userid = CommonSettings.userInfo.userID;
                // The collections are reset before the user check. With a user id of zero or less,
                // no request is sent, the table stays empty and the padding below fills the graph
                // with 20 blank entries.
                CategoryList = new ObservableCollection<Model.Categories>();
                CategoryGraphList = new ObservableCollection<CategoryGraph>();
                if (userid > 0)
                {
                    string ReportServiceURI = CommonSettings.ReportBaseURI;
                    string function = "Top10CategoriesBlocked";
                    string appname = CommonSettings.ApplicationName;
                    string apikey = CommonSettings.ApiKey;

                    string responseString = "";
                    // Parameters are concatenated without URL encoding, so the settings values and
                    // the device id must already be URL-safe; Range carries days unchanged.
                    var webRequest = (HttpWebRequest)WebRequest.Create(ReportServiceURI + function + "?appname=" + appname + "&apikey=" + apikey + "&Userid=" + userid
                        + "&Range=" + days + "&Device=" + deviceid);
                    // GetResponse throws WebException on a transport failure or an error status,
                    // and the catch logs it; the graph then stays empty, because the padding is
                    // skipped.
                    var response = webRequest.GetResponse();
                    var stream = response.GetResponseStream();
                    var streamReader = new StreamReader(stream);
                    responseString = streamReader.ReadToEnd();
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    // Expects a JSON array of Categories objects. A JSON null body deserializes to
                    // null and is treated like no data: the table stays empty and the graph gets
                    // only padding.
                    var DeviceUsages = js.Deserialize<List<Model.Categories>>(responseString);
                    if (DeviceUsages != null)
                    {
                        int nDeviceCount = DeviceUsages.Count;
                        // An empty array gives a single placeholder row carrying the localized
                        // no-record text; the graph is still empty here until the padding adds
                        // twenty blank entries.
                        if (nDeviceCount == 0)
                        {
                            Categories objTopDevicesUsageModel = new Categories();
                            objTopDevicesUsageModel.SINumber = LorroRen.Resources.No_record_found;
                            objTopDevicesUsageModel.Category = "";
                            objTopDevicesUsageModel.Count = "";
                            CategoryList.Add(objTopDevicesUsageModel);
                        }
                        else
                        {
                            for (int i = 0; i < nDeviceCount; i++)
                            {
                                Categories objTopDevicesUsageModel = new Categories();
                                CategoryGraph DevicegraphViewModel = new CategoryGraph();
                                // The rank is the 1-based position in the reply, so the service's
                                // order decides it.
                                objTopDevicesUsageModel.SINumber = (i + 1).ToString();
                                objTopDevicesUsageModel.Category = DeviceUsages[i].Category;
                                DevicegraphViewModel.Name = DeviceUsages[i].Category;
                                objTopDevicesUsageModel.Count = DeviceUsages[i].Count;
                                // Convert.ToInt32 returns 0 for a null count and throws for text
                                // that is not a number; the throw reaches the catch, which also
                                // skips the padding below.
                                DevicegraphViewModel.Count = Convert.ToInt32(DeviceUsages[i].Count);
                                // Every result goes to both the table and the graph, with no upper
                                // limit.
                                CategoryList.Add(objTopDevicesUsageModel);
                                CategoryGraphList.Add(DevicegraphViewModel);
                            }
                        }
                    }
                }
                // The padding sits outside the user and null checks, so it runs on every load that
                // reaches this point. For example, 3 results give 3 real and 17 blank entries,
                // while 25 results give 25 entries and no padding.
                for (int i = CategoryGraphList.Count; i < 20; i++)
                {
                    CategoryGraph DevicegraphViewModel = new CategoryGraph();
                    DevicegraphViewModel.Name = "           ";
                    DevicegraphViewModel.Count = 0;
                    CategoryGraphList.Add(DevicegraphViewModel);
                }
                // Raises the notification once more now that the list is full, so bindings that
                // re-read only on property change see the padded series.
                OnPropertyChanged("CategoryGraphList");
            }
            catch (Exception Ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(Ex, "LoadTopCategoryBlockListInDeviceCategoryBlockedViewModel");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raises PropertyChanged for the given name; it is a no-op when no handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        /// <summary>
        /// Returns false and raises nothing when object.Equals finds the values equal. Otherwise it
        /// stores the value, notifies under the caller's member name and returns true.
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
}
