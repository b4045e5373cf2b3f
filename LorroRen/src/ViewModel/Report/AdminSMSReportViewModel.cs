/*
 * Shows per-day SMS counts for the signed-in user over a range of 1, 7 or 30 days, as a numbered
 * grid and one ten-point chart series. The constructor wires three range commands and loads 30
 * days. Each command reloads through LoadSMSDetails and then moves the highlight brushes to its
 * own button. LoadSMSDetails replaces its collections on every call and fetches JSON from the
 * report service synchronously. Errors are logged through ErrorAnalytics instead of being thrown.
 */
using System;
using System.Linq;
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
using BeldaZo.Model;

using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Report
{
    public class AdminSMSReportViewModel : INotifyPropertyChanged
    {

        #region ctor


        public AdminSMSReportViewModel()
        {
            try
            {




                LastDay = new RelayCommand<object>(OnLastDay);
                LastWeek = new RelayCommand<object>(OnLastWeek);
                LastMonth = new RelayCommand<object>(OnLastMonth);

                // The month button starts highlighted to match the 30-day load. Writing the field
                // skips its change notice, and the week and day backgrounds stay null until a
                // command runs.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;



                // LoadSMSDetails logs its own failures, so this catch only sees errors from the
                // command and brush setup above.
                LoadSMSDetails(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "AdminSMSReportViewModel");
            }
        }

        private void OnLastMonth(object obj)
        {
            try
            {
                // The reload comes before the brush changes. Because LoadSMSDetails logs its own
                // failures, the highlight still moves when the fetch fails.
                LoadSMSDetails(30);


                // One button ends with the highlight background and a white foreground; the other
                // two get a Transparent background and black text.
                MonthBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                WeekBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;

                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;



            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInAdminSMSReportViewModel");
            }

        }

        private void OnLastWeek(object obj)
        {
            try
            {
                // A 7-day range, in the same order as OnLastMonth: reload first, then the
                // highlight.
                LoadSMSDetails(7);

                WeekBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthBackground = Brushes.Transparent;
                DayBackground = Brushes.Transparent;

                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.White;
                DayForeGround = Brushes.Black;




            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInAdminSMSReportViewModel");
            }
        }

        private void OnLastDay(object obj)
        {
            try
            {
                // A 1-day range; after the reload the day button takes the highlight.
                LoadSMSDetails(1);
                WeekBackground = Brushes.Transparent;
                MonthBackground = Brushes.Transparent;

                DayBackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.Black;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.White;


            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInAdminSMSReportViewModel");
            }
        }

        #endregion ctor


        #region public Properties



        /// <summary>
        /// Grid rows: one per returned day, numbered from 1, or a single placeholder row when the
        /// list is empty.
        /// </summary>
        private ObservableCollection<SMSData> _smsdata;

        public ObservableCollection<SMSData> SMSData
        {
            get { return _smsdata; }
            set
            {
                _smsdata = value;
                OnPropertyChanged("SMSData");
            }
        }

        /// <summary>
        /// The series filled from the SMS counts. After a completed load with a positive user ID it
        /// holds exactly 10 points.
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
        /// Reset to an empty collection on each load, and nothing in this class adds points to it.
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

        private void OnPropertyChanged(string propertyName)
        {
            // Copies the event to a local so a concurrent unsubscribe between the null check and
            // the call cannot lead to a null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Assigns and notifies only when object.Equals reports a difference, and returns whether
        /// the value changed. The properties here use setters that notify on every assignment.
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
        /// Builds the grid rows and the chart series for the given range, and sends days as the
        /// Range query parameter.
        /// </summary>
        public void LoadSMSDetails(int days)
        {
            try
            {
                String username = CommonSettings.userInfo.username;
                int userid = CommonSettings.userInfo.userID;
                // Replaced before the user check. With a user ID of zero or less, the grid and the
                // chart stay empty and unpadded.
                SMSData = new ObservableCollection<SMSData>();
                BlockGraph = new ObservableCollection<CallGraph>();
                LogGraph = new ObservableCollection<CallGraph>();
                if (userid > 0)
                {
                    // A blocking GET to SMSPerDay; the calling thread waits for the full response
                    // body.
                    string devicedetails = new StreamReader(WebRequest.Create(CommonSettings.ReportBaseURI + "SMSPerDay" + "?appname="
                        + CommonSettings.ApplicationName + "&apikey=" + CommonSettings.ApiKey + "&Userid=" +
                      userid + "&Range=" + days + "&Device=" + "").GetResponse().GetResponseStream()).ReadToEnd();
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    // A null result skips the grid and the real chart points, so only the ten
                    // filler points remain.
                    List<SMSData> smsdata = js.Deserialize<List<SMSData>>(devicedetails);
                    if (smsdata != null)
                    {

                        int recordcount = smsdata.Count;
                        if (recordcount == 0)
                        {
                            // An empty list becomes one placeholder row with the localized
                            // no-record text and a blank count and date.
                            SMSData sms = new SMSData();
                            sms.SINumber = LorroRen.Resources.No_record_found;
                            sms.Count = "";
                            sms.LogDate = "";
                            SMSData.Add(sms);
                        }
                        else
                        {
                            for (int i = 0; i < recordcount; i++)
                            {

                                //Update the Report List
                                SMSData sms = new SMSData();

                                int x = i + 1;
                                sms.SINumber = x.ToString();
                                sms.Count = smsdata[i].Count;
                                // Keeps the first 10 characters of LogDate. A shorter string
                                // throws, and the catch leaves the rows added before the failure.
                                sms.LogDate = smsdata[i].LogDate.Substring(0, 10);
                                SMSData.Add(sms);
                                // Only the first 10 records become chart points. Convert.ToInt32
                                // turns a null count into 0 and throws on non-numeric text.
                                if (i < 10)
                                {
                                    CallGraph log = new CallGraph();
                                    log.Date = smsdata[i].LogDate.Substring(0, 10);
                                    log.Count = Convert.ToInt32(smsdata[i].Count);
                                    LogGraph.Add(log);
                                }
                            }
                        }
                    }
                    // Pads the series to 10 points with blank-date zero entries: 4 records give 6
                    // fillers, and 10 or more give none.
                    for (int i = LogGraph.Count; i < 10; i++)
                    {
                        CallGraph log = new CallGraph();
                        log.Date = "          ";
                        log.Count = 0;
                        LogGraph.Add(log);
                    }
                    

                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSMSDetailsInAdminSMSReportViewModel") ;
            }
        }
    }
}
