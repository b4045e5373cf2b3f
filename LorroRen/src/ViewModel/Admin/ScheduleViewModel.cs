using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using BeldaZo.Common;
using BeldaZo.Views.Admin;
using BeldaZoTree;
using GalaSoft.MvvmLight.Command;
using LorroRen.Common;
using Resources = LorroRen.Resources;

namespace BeldaZo.ViewModel.Admin
{
    /// <summary>
    /// Edits the blocking schedule, lockData.Schedules, from ScheduleInfo's combos: the day
    /// (cbDaylist), the start (cbHourlist, cbminutelist) and the stop (cbstophour, cbstopminute).
    /// Items keep the day's English name and times as "H:M", as BeldaZoData.CheckScheduler reads
    /// them. Like the other settings screens it changes lockData in memory only.
    /// </summary>
    public class ScheduleViewModel : INotifyPropertyChanged
    {
        private static readonly string[] DayValues = { "Every Day", "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday" };

        private ObservableCollection<ScheduleItem> _ScheduleList;

        public ObservableCollection<string> DayList { get; set; }
        public ObservableCollection<string> HourList { get; set; }
        public ObservableCollection<string> MinuteList { get; set; }

        /// <summary>
        /// Indexes into DayList, HourList and MinuteList, so an index is also the hour or minute.
        /// </summary>
        public int SelectedDay { get; set; }
        public int StartHour { get; set; }
        public int StartMinute { get; set; }
        public int StopHour { get; set; }
        public int StopMinute { get; set; }

        public ObservableCollection<ScheduleItem> ScheduleList
        {
            get { return _ScheduleList; }
            set
            {
                _ScheduleList = value;
                OnPropertyChanged("ScheduleList");
            }
        }

        public RelayCommand<object> AddSchedule { get; set; }
        public RelayCommand<object> DeleteSchedule { get; set; }

        public ScheduleViewModel()
        {
            try
            {
                DayList = new ObservableCollection<string> { Resources.Every_Day, Resources.Sunday, Resources.Monday, Resources.Tuesday, Resources.Wednesday, Resources.Thursday, Resources.Friday, Resources.Saturday };
                HourList = new ObservableCollection<string>(Enumerable.Range(0, 24).Select(h => h.ToString("00")));
                MinuteList = new ObservableCollection<string>(Enumerable.Range(0, 60).Select(m => m.ToString("00")));
                AddSchedule = new RelayCommand<object>(OnAddSchedule);
                DeleteSchedule = new RelayCommand<object>(OnDeleteSchedule);
                LoadSchedules();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "ScheduleViewModel");
            }
        }

        private void LoadSchedules()
        {
            ScheduleList = new ObservableCollection<ScheduleItem>(CommonSettings.m_settGUI.lockData.Schedules);
        }

        private void OnAddSchedule(object obj)
        {
            try
            {
                if (StartHour * 60 + StartMinute >= StopHour * 60 + StopMinute)
                {
                    new MessageWindow(Resources.Start_time_should_be_less_than).ShowDialog();
                    return;
                }
                BeldaZoData lockData = CommonSettings.m_settGUI.lockData;
                ScheduleItem item = new ScheduleItem(DayValues[SelectedDay], StartHour + ":" + StartMinute, StopHour + ":" + StopMinute);
                item.ID = lockData.GetNextScheduleID();
                lockData.Schedules.Add(item);
                LoadSchedules();
                new MessageWindow(Resources.Schedule_Added_Successfully).ShowDialog();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnAddScheduleInScheduleViewModel");
            }
        }

        private void OnDeleteSchedule(object obj)
        {
            try
            {
                ScheduleItem item = (ScheduleItem)obj;
                CommonSettings.m_settGUI.lockData.Schedules.RemoveAll(s => s.ID == item.ID);
                LoadSchedules();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeleteScheduleInScheduleViewModel");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
