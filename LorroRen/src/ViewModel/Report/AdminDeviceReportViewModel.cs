/*
 * Lists the devices that belong to the signed-in user and opens a per-device summary page when one
 * is chosen. Each load runs on a new background thread, started from the constructor and again on
 * every DeviceName assignment. Only the most recently started thread may publish its result to
 * DeviceList. SelRow selects the active filter sent to the service, and DeviceNames supplies three
 * fixed filter labels. ViewDevice stores the chosen device in shared CommonSettings and navigates
 * the main window's frame, so m_main must be set before that command runs.
 */
using System;
using System.Linq;
using System.Net;
using System.IO;
using System.Windows.Controls;
using System.Windows;
using System.Web.Script.Serialization;
using BeldaZo.Model;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Threading;
using GalaSoft.MvvmLight.Command;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Report
{
    public class AdminDeviceReportViewModel : INotifyPropertyChanged
    {

        #region ctor

        public AdminDeviceReportViewModel()
        {
            try
            {
                // Returns as soon as the worker thread starts. DeviceList stays null until that
                // thread finishes, and the filter used is whatever SelRow holds when the thread
                // reads it, which is 0 at construction.
                LoadDeviceDetails();
                LoadDeviceNameList();
                ViewDevice = new RelayCommand<object>(OnViewDevice);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "AdminDeviceReportViewModel");
            }
        }
        /// <summary>
        /// The main window whose maincontainer frame OnViewDevice navigates. Nothing in this class
        /// assigns it; while it is null the command throws, and the error is only logged.
        /// </summary>
        public BELDAZO.MainWindow m_main;
        private void OnViewDevice(object obj)
        {
            try
            {
                // The command parameter must be a Device. Any other type throws
                // InvalidCastException, which the catch logs, and the settings and the page stay
                // unchanged.
                Device dev = (Device)obj;
                // The device ID and platform go into shared static settings before the
                // DeviceSummary page is constructed and navigated to.
                BeldaZo.Common.CommonSettings.DeviceId = dev.ComputerIDField;
                BeldaZo.Common.CommonSettings.DevicePlatform = dev.DeviceTypeField;
                Views.Report.DeviceSummary viewreport = new Views.Report.DeviceSummary();



                m_main.maincontainer.Navigate(viewreport);
                // Set after navigation, so if Navigate throws, BackObject keeps its previous
                // value.
                BeldaZo.Common.CommonSettings.BackObject = "DeviceSummary";
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnViewDeviceInAdminDeviceReportViewModel");
            }
        }


        #endregion ctor

        #region public Properties
        private ObservableCollection<Device> _DeviceList;
        public ObservableCollection<Device> DeviceList
        {
            get { return _DeviceList; }
            set
            {
                _DeviceList = value;
                OnPropertyChanged("DeviceList");
            }
        }

        private string _DeviceName;
        public string DeviceName
        {
            get { return _DeviceName; }
            set
            {
                // Every assignment, even of the same value, starts a new background load before
                // the change notice. That load reads SelRow and does not send DeviceName.
                _DeviceName = value;
                LoadDeviceDetails();
                OnPropertyChanged("DeviceName");
            }
        }

        private List<string> _DeviceNames;
        public List<string> DeviceNames
        {
            get { return _DeviceNames; }
            set
            {
                _DeviceNames = value;
                OnPropertyChanged("DeviceNames");
            }
        }

        private int _SelRow;
        /// <summary>
        /// The filter index read by LoadDevices. Setting it does not start a reload on its own.
        /// </summary>
        public int SelRow
        {
            get { return _SelRow; }
            set
            {
                _SelRow = value;
                OnPropertyChanged("SelRow");
            }
        }
        #endregion public Properties



        #region INotifyPropertyChanged implementation
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }

        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }



        public RelayCommand<object> ViewDevice
        { get; set; }

        public class AppGraph
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }
        #endregion
        /// <summary>
        /// Fixed filter labels in the order All, Windows Only, Android Only. Assigning the list
        /// raises DeviceNames once.
        /// </summary>
        public void LoadDeviceNameList()
        {
            try
            {
                List<string> DevNames = new List<string>();
                DevNames.Add("All");
                DevNames.Add("Windows Only");
                DevNames.Add("Android Only");
                DeviceNames = DevNames;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDeviceNameListInAdminDeviceReportViewModel");
            }
        }

        /// <summary>
        /// Runs on a worker thread started by LoadDeviceDetails. Overlapping runs can finish in any
        /// order; only the most recently started one assigns DeviceList.
        /// </summary>
        private void LoadDevices()
        {
            try
            { 
            int userid = BeldaZo.Common.CommonSettings.userInfo.userID;
            string tockenid = BeldaZo.Common.CommonSettings.Settingstocken;
            String username = BeldaZo.Common.CommonSettings.userInfo.username;
            // Maps the selected row to the service's Activefilter value: 1 becomes 3, 2 becomes 4,
            // and 0 or any other value is sent unchanged.
            int localsel = SelRow;
            if (SelRow == 1)
            {
                localsel = 3;
            }
            if (SelRow == 2)
            {
                localsel = 4;
            }
            string searchString = "";
            int i = 0;
            List<LorroRen.Model.DeviceRecord> records = new List<LorroRen.Model.DeviceRecord>();
            // A synchronous request made on the worker thread, so only that thread waits for the
            // response.
            string devicedetails = new StreamReader(WebRequest.Create(BeldaZo.Common.CommonSettings.SettingsBaseURI + "GetDevicesForUser" + "?appname="
                   + BeldaZo.Common.CommonSettings.ApplicationName + "&apikey=" + BeldaZo.Common.CommonSettings.ApiKey
                   + "&Userid=" + userid + "&Username=" + username + "&Searchstr="+ searchString + "&Activefilter=" + localsel).GetResponse().GetResponseStream()).ReadToEnd();
            // The response is deserialized only when its text contains "ID". Otherwise records
            // stays empty and DeviceList becomes an empty collection.
            if (devicedetails.Contains("ID"))
            {
                System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
                records = js.Deserialize<List<LorroRen.Model.DeviceRecord>>(devicedetails);
            }
            ObservableCollection<Device> applist = new ObservableCollection<Device>();
            for (int x = 0; x < records.Count; x++)
            {

                Device obj = new Device();
                // Rows are numbered from 1 in the order the response lists them.
                obj.SINumber = i + 1;
                obj.ComputerIDField = records[x].DeviceName;    //DeviceName
                obj.ComputerNameField = records[x].FriendlyName;  //FriendlyName 
                obj.CreatedOnField = records[x].CreatedOn;
                obj.DeviceTypeField = records[x].DeviceType;
                obj.IDField = records[x].ID;
                obj.IsActiveField = records[x].IsActive;
                obj.PhotoField = records[x].Photo;
                obj.SettingsNameField = records[x].SettingsName;
                obj.SettingsNameField = records[x].SettingsName;
                obj.userID = records[x].UserID;
                obj.DivCheck = false;
                applist.Add(obj);
                i++;

            }
            // Pairs with the lock in LoadDeviceDetails, and a thread that has been superseded
            // drops its list. For example, loads A and B start in that order; B finishes first and
            // publishes, then A finishes, fails the check and is discarded. DeviceList and its
            // change notice are set on this worker thread.
            lock (_deviceThreadLock)
            {
                if (Thread.CurrentThread == _latestDeviceThread)
                {
                    DeviceList = applist;
                }
            }


            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDevicesInAdminDeviceReportViewModel");
            }
        }

        /// <summary>
        /// Guards _latestDeviceThread, which holds the most recently created load thread.
        /// </summary>
        private readonly object _deviceThreadLock = new object();
        private Thread _latestDeviceThread;

        private void LoadDeviceDetails()
        {
            try
            {
                // The thread is recorded as latest before Start, so when it reaches the check in
                // LoadDevices it finds itself there unless a newer load has begun in the meantime.
                Thread deviceThread = new Thread(LoadDevices);
                lock (_deviceThreadLock)
                {
                    _latestDeviceThread = deviceThread;
                }
                deviceThread.Start();

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDeviceDetailsInAdminDeviceReportViewModel") ;
            }
        }
    }



}
