/*
 * Shows per-day call counts for the signed-in user over a range of 1, 7 or 30 days, as a numbered
 * grid and two ten-point chart series for blocked and logged calls. The constructor wires the
 * LastDay, LastWeek and LastMonth commands and loads the 30-day range. Each command reloads
 * through LoadCallDetails and then moves the highlight brushes to its own button. LoadCallDetails
 * replaces all three collections on every call, reads the user from shared CommonSettings and
 * fetches JSON from the report service synchronously. Failures are logged through ErrorAnalytics
 * instead of being thrown.
 */
using System;
using System.Net;
using System.IO;
using System.Web.Script.Serialization;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Collections.ObjectModel;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows;
using System.Windows.Media;
using System.Windows.Data;
using BeldaZo.Model;

using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using System.Globalization;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Report
{
    public class AdminCallReportViewModel : INotifyPropertyChanged
    {

        #region ctor


        public AdminCallReportViewModel()
        {
            try
            {




                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);

                // The month button starts highlighted to match the 30-day load below. Writing the
                // field directly raises no change notice for MonthBackground, and WeekBackground
                // and DayBackground stay null until a command runs.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;



                // LoadCallDetails catches and logs its own exceptions, so a failed fetch never
                // reaches this catch; this catch only sees failures in the command and brush setup
                // above.
                LoadCallDetails(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "AdminCallReportViewModel");
            }
        }

        private void OnLastMonth(object obj)
        {
            try
            {
                // The reload comes first and the brushes follow. Because LoadCallDetails logs its
                // own errors, the highlight still moves to the month button when the fetch fails.
                LoadCallDetails(30);


                // Exactly one of the three buttons ends with the highlight background and a white
                // foreground; the other two get a Transparent background and black text.
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;

                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;



            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInAdminCallReportViewModel");
            }

        }

        private void OnLastWeek(object obj)
        {
            try
            {
                // Follows the same order as OnLastMonth: a 7-day reload first, then the week
                // button takes the highlight.
                LoadCallDetails(7);

                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;

                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;




            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInAdminCallReportViewModel");
            }
        }

        private void OnLastDay(object obj)
        {
            try
            {
                // A 1-day reload, then the day button takes the highlight. The background
                // assignments come in a different order from the other handlers but end in the
                // same state, with one button highlighted.
                LoadCallDetails(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;

                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;


            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInAdminCallReportViewModel");
            }
        }

        #endregion ctor


        #region public Properties



        /// <summary>
        /// Rows for the report grid. There is one row per returned day, numbered from 1, or a
        /// single placeholder row when the service returns an empty list.
        /// </summary>
        private ObservableCollection<ReportData> _calldata;

        public ObservableCollection<ReportData> CallData
        {
            get { return _calldata; }
            set
            {
                _calldata = value;
                OnPropertyChanged("CallData");
            }
        }

        /// <summary>
        /// Chart series of logged-call counts. After a load that completes with a positive user ID
        /// it holds exactly 10 points: the real ones first, then blank-date zeros.
        /// </summary>
        private ObservableCollection<CallGraph> _loggraph;

        public ObservableCollection<CallGraph> LogGraph
        {
            get { return _loggraph; }
            set
            {
                _loggraph = value;
                OnPropertyChanged("LogGraph");
            }
        }

        /// <summary>
        /// The blocked-call counterpart of LogGraph, filled in step with it both in the record loop
        /// and in the padding loop.
        /// </summary>
        private ObservableCollection<CallGraph> _blockgraph;

        public ObservableCollection<CallGraph> BlockGraph
        {
            get { return _blockgraph; }
            set
            {
                _blockgraph = value;
                OnPropertyChanged("BlockGraph");
            }
        }

        /// <summary>
        /// This brush and the five below mark which range button is active. The constructor and the
        /// three command handlers set them.
        /// </summary>
        private Brush _dayforeground;
        public Brush DayForeGround
        {
            get { return _dayforeground; }
            set
            {
                _dayforeground = value;
                OnPropertyChanged("DayForeGround");
            }
        }

        private Brush _weekforeground;
        public Brush WeekForeGround
        {
            get { return _weekforeground; }
            set
            {
                _weekforeground = value;
                OnPropertyChanged("WeekForeGround");
            }
        }

        private Brush _monthforeground;
        public Brush MonthForeGround
        {
            get { return _monthforeground; }
            set
            {
                _monthforeground = value;
                OnPropertyChanged("MonthForeGround");
            }
        }

        private Brush _daybackground;
        public Brush DayBackground
        {
            get { return _daybackground; }
            set
            {
                _daybackground = value;
                OnPropertyChanged("DayBackground");
            }
        }

        private Brush _monthbackground;
        public Brush MonthBackground
        {
            get { return _monthbackground; }
            set
            {
                _monthbackground = value;
                OnPropertyChanged("MonthBackground");
            }
        }

        private Brush _weekbackground;
        public Brush WeekBackground
        {
            get { return _weekbackground; }
            set
            {
                _weekbackground = value;
                OnPropertyChanged("WeekBackground");
            }
        }
        #endregion public Properties



        #region INotifyPropertyChanged implementation
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Copies the event to a local first, so a handler removed on another thread between the
        /// null check and the call cannot lead to a null invocation.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Assigns and notifies only when object.Equals reports a difference, and returns whether
        /// the value changed. The properties in this class use their own setters, which notify on
        /// every assignment.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        /// <summary>
        /// Bound to the range buttons. The handlers receive the command parameter but do not read
        /// it.
        /// </summary>
        public RelayCommand<object> LastDay
        { get; set; }

        public RelayCommand<object> LastWeek
        { get; set; }

        public RelayCommand<object> LastMonth
        { get; set; }
        #endregion

        /// <summary>
        /// Builds the grid rows and both chart series for the given range, and sends days unchanged
        /// as the Range query parameter.
        /// </summary>
        public void LoadCallDetails(int days)
        {
            try
            {
                String username = CommonSettings.userInfo.username;
                int userid = CommonSettings.userInfo.userID;
                // The collections are replaced before the user check. With a user ID of zero or
                // less, the view therefore shows an empty grid and empty charts, with no padding.
                CallData = new ObservableCollection<ReportData>();
                BlockGraph = new ObservableCollection<CallGraph>();
                LogGraph = new ObservableCollection<CallGraph>();
                if (userid > 0)
                {
                    // A blocking HTTP GET whose whole response body is read into a string. It runs
                    // on whichever thread called LoadCallDetails, and that thread waits for the
                    // response.
                    string devicedetails = new StreamReader(WebRequest.Create(CommonSettings.ReportBaseURI + "CallsPerDay" + "?appname="
                        + CommonSettings.ApplicationName + "&apikey=" + CommonSettings.ApiKey + "&Userid=" + userid + "&Range=" + days + "&Device=" + "").GetResponse().GetResponseStream()).ReadToEnd();
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    // A null result skips the grid and the real chart points, so only the ten
                    // filler points added below remain.
                    List<ReportData> calldata = js.Deserialize<List<ReportData>>(devicedetails);
                    if (calldata != null)
                    {

                        int recordcount = calldata.Count;
                        if (recordcount == 0)
                        {
                            // An empty list becomes one placeholder row carrying the localized
                            // no-record text, with blank counts and date; the charts then get ten
                            // fillers.
                            ReportData rp = new ReportData();
                            rp.SINumber = LorroRen.Resources.No_record_found;
                            rp.BlockedCount = "";
                            rp.LogCount = "";
                            rp.LogDate = "";
                            CallData.Add(rp);
                        }
                        else
                        {
                            for (int i = 0; i < recordcount; i++)
                            {

                                //Update the Report List
                                ReportData rp = new ReportData();

                                int x = i + 1;
                                rp.SINumber = x.ToString();
                                rp.BlockedCount = calldata[i].BlockedCount;
                                rp.LogCount = calldata[i].LogCount;
                                // Keeps only the first 10 characters of LogDate. A shorter date
                                // string throws, the catch logs it, and the collections keep the
                                // rows added before the failure.
                                rp.LogDate = calldata[i].LogDate.Substring(0, 10);



                                CallData.Add(rp);
                                // Only the first 10 records feed the charts: with 15 records the
                                // grid gets 15 rows and each series gets 10 points.
                                // Convert.ToInt32 turns a null count into 0 and throws on
                                // non-numeric text.
                                if (i < 10)
                                {
                                    CallGraph block = new CallGraph();
                                    block.Date = calldata[i].LogDate.Substring(0, 10);
                                    block.Count = Convert.ToInt32(calldata[i].BlockedCount);
                                    BlockGraph.Add(block);


                                    CallGraph log = new CallGraph();
                                    log.Date = calldata[i].LogDate.Substring(0, 10);
                                    log.Count = Convert.ToInt32(calldata[i].LogCount);
                                    LogGraph.Add(log);
                                }


                            }
                        }
                    }
                    // Pads both series to 10 points with blank-date zero entries, using
                    // BlockGraph's count for both. With 3 records the loop runs for i = 3 to 9 and
                    // adds 7 fillers to each series; with 10 or more records it adds nothing.
                    for (int i = BlockGraph.Count; i < 10; i++)
                    {
                        CallGraph block = new CallGraph();
                        block.Date = "         ";
                        block.Count = 0;
                        BlockGraph.Add(block);


                        CallGraph log = new CallGraph();
                        log.Date = "        ";
                        log.Count = 0;
                        LogGraph.Add(log);
                    }
                    



                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadCallDetailsInAdminCallReportViewModel");
            }
        }

        #region ValueConverter
        /// <summary>
        /// Convert takes a bool and returns Visible or Collapsed, never Hidden. ConvertBack takes a
        /// Visibility and returns true only for Visible. Any other input type throws
        /// NotImplementedException.
        /// </summary>
        public class Bool2Visibility : IValueConverter
        {
            #region IValueConverter Members


            public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                if (value is bool)
                {
                    return ((bool)value) ? Visibility.Visible : Visibility.Collapsed;
                }
                throw new NotImplementedException();
            }

            public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                if (value is Visibility)
                {

                    return ((Visibility)value == Visibility.Visible) ? true : false;
                }
                throw new NotImplementedException();
            }

            #endregion
        }

        #endregion ValueConverter
    }
    /// <summary>
    /// One chart point: a date label and the count drawn for it. The SMS report uses it as well.
    /// </summary>
    public class CallGraph
    {
        public string Date { get; set; }
        public int Count { get; set; }
    }

}
