/*
 * Builds the most-called numbers ranking for the signed-in user over 1, 7 or 30 days, as table
 * rows in CallList and graph points in NumberGraphList. The LastDay, LastWeek and LastMonth
 * commands each call LoadTopCallList with their day count. Each command then moves the highlight
 * brushes onto its own button, and the constructor loads 30 days with the month button marked.
 * LoadTopCallList fetches a JSON array synchronously from the report service and rebuilds both
 * collections from it. NumberGraphList holds one entry per returned number, with no filler
 * entries.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using System.Web;
using LorroRen.Common;
using System.Net;
using System.IO;
using System.Windows.Media;
using System.Web.Script.Serialization;
using System.Windows.Documents;

namespace BeldaZo.ViewModel.Report
{
   public class TopNumberUsageViewModel : INotifyPropertyChanged
    {
        private ObservableCollection<Call> _callList;

        private ObservableCollection<NumberGraph> _numberGraphlist;

        /// <summary>
        /// Foreground and background brushes for the three range buttons; the handlers keep exactly
        /// one of them highlighted with a white foreground.
        /// </summary>
        private Brush _dayforeground;
        private Brush _weekforeground;

        private Brush _monthforeground;


        private Brush _daybackground;

        private Brush _monthbackground;

        private Brush _weekbackground;
        /// <summary>
        /// The setter notifies with the new instance; LoadTopCallList assigns an empty collection
        /// here at the start of each call.
        /// </summary>
        public ObservableCollection<Call> CallList
        {
            get => _callList;
            set
            {
                _callList = value;
                OnPropertyChanged(nameof(CallList));
            }
        }
     

        /// <summary>
        /// Graph data, rebuilt on every load; it is empty when the service returns no rows or the
        /// user id is not positive.
        /// </summary>
        public ObservableCollection<NumberGraph> NumberGraphList
        {
            get => _numberGraphlist;
            set
            {
                _numberGraphlist = value;
                OnPropertyChanged(nameof(NumberGraphList));
            }
        }


        /// <summary>
        /// Each brush setter raises PropertyChanged unconditionally, including when the same brush
        /// is assigned again.
        /// </summary>
        public Brush DayForeGround
        {
            get => _dayforeground;
            set { _dayforeground = value; OnPropertyChanged(nameof(DayForeGround)); }

        }




        public Brush WeekForeGround
        {
            get => _weekforeground;
            set { _weekforeground = value; OnPropertyChanged(nameof(WeekForeGround)); }

        }





        public Brush MonthForeGround
        {
            get => _monthforeground;

            set { _monthforeground = value; OnPropertyChanged(nameof(MonthForeGround)); }

        }







        public Brush DayBackground
        {
            get => _daybackground;

            set { _daybackground = value; OnPropertyChanged(nameof(DayBackground)); }

        }




        public Brush MonthBackground
        {
            get => _monthbackground;

            set { _monthbackground = value; OnPropertyChanged(nameof(MonthBackground)); }

        }



        public Brush WeekBackground
        {
            get => _weekbackground;

            set { _weekbackground = value; OnPropertyChanged(nameof(WeekBackground)); }

        }










        /// <summary>
        /// Commands bound to the range buttons; the object parameter is not read by the handlers.
        /// </summary>
        public RelayCommand<Object> LastDay { get; set; }
        public RelayCommand<Object> LastWeek { get; set; }

        public RelayCommand<Object> LastMonth { get; set; }

        /// <summary>
        /// Creates the commands, puts the month button in its selected look and loads 30 days. An
        /// exception is logged through ErrorAnalytics with the class name as tag.
        /// </summary>
        public TopNumberUsageViewModel()
        {
            try
            {
                LastDay = new RelayCommand<Object>(OnLastDay);
                LastWeek = new RelayCommand<Object>(OnLastWeek);
                LastMonth = new RelayCommand<Object>(OnLastMonth);
                // Assigned to the backing field, so no change event fires; week and day
                // backgrounds remain null until the first command runs.
                _monthbackground = (SolidColorBrush)new BrushConverter().ConvertFromString("#4FDAA0");
                MonthForeGround = Brushes.White;
                WeekForeGround = Brushes.Black;
                DayForeGround = Brushes.Black;

                LoadTopCallList(30);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopNumberUsageViewModel");
            }
        }
        /// <summary>
        /// Fetches 30 days first and restyles afterwards, so the month highlight appears only once
        /// the request has finished.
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastMonthInTopNumberUsageViewModel");
            }
        }

        /// <summary>
        /// Week variant: 7 days, with the week button given the highlight and white text.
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastWeekInTopNumberUsageViewModel");
            }
        }

        /// <summary>
        /// Day variant: 1 day, with both other backgrounds set transparent.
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnLastDayInTopNumberUsageViewModel");
            }
        }

        /// <summary>
        /// Requires CommonSettings.userInfo to be non-null; with a userID of 0 or less both
        /// collections end up empty and no request is sent.
        /// </summary>
        public  void LoadTopCallList(int days)
        {

            try
            {
                int userid = CommonSettings.userInfo.userID;
                
                    // Fresh collections on each call keep rows from a previous range out of the
                    // new result.
                    CallList = new ObservableCollection<Call>();
                    NumberGraphList = new ObservableCollection<NumberGraph>();



                    if (userid > 0)
                    {
                        string username = CommonSettings.userInfo.username;
                        // Reads the same setting as userid above; this copy is the value placed in
                        // the query.
                        int id = CommonSettings.userInfo.userID;
                        string BaseURI = CommonSettings.ReportBaseURI;
                        string method = "Top10Calls";
                        string appname = CommonSettings.ApplicationName;
                        string apikey = CommonSettings.ApiKey;

                        // Synchronous GET with appname, apikey, Userid, the day count as Range and
                        // an empty Device parameter; the thread waits until the response arrives,
                        // and network or HTTP errors throw into the catch.
                        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(BaseURI + method + "?appname=" + appname + "&apikey=" + apikey + "&Userid=" + id + "&Range=" + days + "&Device=");
                        HttpWebResponse response = (HttpWebResponse)request.GetResponse();
                        Stream receiveStream = response.GetResponseStream();
                        StreamReader readStream = new StreamReader(receiveStream);
                        string dataString = readStream.ReadToEnd();
                        JavaScriptSerializer scriptSerializer = new JavaScriptSerializer();
                        // The body is deserialized as a JSON array of Call objects.
                        List<Call> site = scriptSerializer.Deserialize<List<Call>>(dataString);
                        // A null deserialization result throws here and is logged by the catch,
                        // leaving both collections empty.
                        int siteCount = site.Count;
                        // No results gives a single table row carrying the localized no-record
                        // text in SINumber and blank Number and Count; the graph stays empty.
                        if (siteCount == 0)
                        {
                            Call call = new Call();
                            call.SINumber = LorroRen.Resources.No_record_found;
                            call.Number = "";
                            call.Count = "";
                            CallList.Add(call);
                        }
                        else
                        {
                            for (int i = 0; i < siteCount; i++)
                            {
                                Call call = new Call();
                                NumberGraph numberGraph = new NumberGraph();
                                // The 1-based rank follows response order, so the first element
                                // shows "1".
                                call.SINumber = (i + 1).ToString();
                                call.Number = site[i].Number;
                                numberGraph.Number = site[i].Number;
                                call.Count = (site[i].Count).ToString();
                                // Parses the count text for the graph; a non-numeric value throws
                                // and stops the loop, keeping the rows already added.
                                numberGraph.Count = Convert.ToInt32(site[i].Count);
                                NumberGraphList.Add(numberGraph);
                                CallList.Add(call);
                            }
                        }

                    }

                
            }
            catch (Exception ex)
            {
                // Failures are logged under the method name instead of propagating, so the command
                // handlers still apply their brush changes.
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTopCallList");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Notifies bound views of a property change; null-safe when nothing is subscribed.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Change property value
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName]string propertyName = null)
        {
            // Returns false and skips notification when the value equals the stored one by
            // object.Equals; otherwise it stores the value, notifies under the caller's name and
            // returns true.
            if (object.Equals(storage, value)) return false;
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }


        /// <summary>
        /// One graph point: the number as a label and its integer count.
        /// </summary>
        public class NumberGraph
        {
            public string Number { get; set; }
            public int Count { get; set; }
        }

        
    }
}
