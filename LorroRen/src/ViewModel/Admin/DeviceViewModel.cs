/*
 * Admin device screen view model that loads the signed-in user's devices from a settings web
 * service into DeviceList and runs the commands the screen binds to. Device loads run on worker
 * threads and honour the current SearchText and SelRow; only the most recently registered load may
 * publish its result. Activation and deactivation first fetch the user record from a user service
 * to check the subscription and the activation counts, then send the ids of the checked rows in
 * one request. Rows ticked through CheckStatus or select-all collect in m_lstSelectedDevices, and
 * setting SettingName sends the chosen setting to each of them. View, edit and report hand the
 * device over through CommonSettings and navigate m_main, which must be assigned first.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Web;
using GalaSoft.MvvmLight.Command;
using LorroRen.Model;
using LorroRen.Common;
using BeldaZo.Model;
using LorroRen;
using System.Xml.Serialization;
using BeldaZo.Common;
using System.Windows.Controls;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using System.Windows;
using System.Windows.Resources;
using System.Web.UI.WebControls;

namespace BeldaZo.ViewModel.Admin
{
    // The tree's global BeldaZoUserInfoEx (PascalCase) would win over the using above; the app reads this one.
    using BeldaZoUserInfoEx = LorroRen.Model.BeldaZoUserInfoEx;
    /// <summary>
    /// Implements INotifyPropertyChanged by hand, and most setters raise the event even when the
    /// value has not changed.
    /// </summary>
    public class DeviceViewModel : INotifyPropertyChanged
    {
        #region properites
        /// <summary>
        /// Callers replace DeviceList with a new collection instead of changing it in place, so the
        /// setter's notification is how the grid learns about every reload.
        /// </summary>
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
        /// <summary>
        /// The private field is DeviceNames and the public property is _DeviceNames;
        /// LoadDeviceNameList writes the field directly, so that write raises no notification.
        /// </summary>
        private List<string> DeviceNames;
        public List<string> _DeviceNames
        {
            get { return DeviceNames; }
            set
            {
                DeviceNames = value;
                OnPropertyChanged("DeviceNames");
            }
        }
        private string _DeviceName;
        /// <summary>
        /// Every assignment, even of the same value, starts a new background device load before the
        /// change is announced.
        /// </summary>
        public string DeviceName
        {
            get { return _DeviceName; }
            set
            {
                _DeviceName = value;
                LoadDeviceGrid();
                OnPropertyChanged("DeviceName");
            }
        }
        private int _SelRow;
        /// <summary>
        /// LoadDevice reads this value when its thread runs and sends it as the integer
        /// Activefilter; the constructor sets it to 0 before the first load.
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

        private int _SelSettingRow;
        public int SelSettingRow
        {
            get { return _SelSettingRow; }
            set
            {
                _SelSettingRow = value;
                OnPropertyChanged("SelSettingRow");
            }
        }
        private string _searchtext;
        /// <summary>
        /// Setting this does not reload anything; the value is used only on the next load, which
        /// SearchSubmit, ClearCommand or any other LoadDeviceGrid call starts, and it goes into the
        /// Searchstr query value as is.
        /// </summary>
        public string SearchText
        {
            get
            {
                return _searchtext;
            }

            set
            {
                _searchtext = value;
                OnPropertyChanged("SearchText");
            }
        }
        private List<SettingsData> _lstSettings;
        /// <summary>
        /// LoadSettingsList assigns a new empty list here and then adds to it, so the notification
        /// fires while the list is still empty; a List raises no event for each Add.
        /// </summary>
        public List<SettingsData> SettingsList
        {
            get
            {
                return _lstSettings;
            }

            set
            {
                _lstSettings = value;
                OnPropertyChanged("SettingsList");
            }
        }

        private SettingsData _SettingName;
        /// <summary>
        /// Each assignment starts UpdateSettings, which sends this setting's ID for every device in
        /// m_lstSelectedDevices on a worker thread.
        /// </summary>
        public SettingsData SettingName
        {
            get { return _SettingName; }
            set
            {
                _SettingName = value;
                UpdateSettings();
                OnPropertyChanged("SettingName");
            }
        }
        public string _ComputerIDField;
        private string _IsActiveField;
        private string _Platform;
        private string _DeviceTypeField;
        private string _SettingsNameField;
        private string _PhotoField;
        private string _CreatedOnField;
        /// <summary>
        /// OnDeviceAllChecked reads CheckAll to decide whether each rebuilt row is ticked or
        /// unticked.
        /// </summary>
        private bool _CheckAll;
        private bool _DivCheck;


        public string ComputerIDField
        {
            get { return _ComputerIDField; }
            set
            {
                _ComputerIDField = value;
                OnPropertyChanged("ComputerIDField");
            }
        }

        public string IsActiveField
        {
            get { return _IsActiveField; }
            set
            {
                _IsActiveField = value;
                OnPropertyChanged("IsActiveField");

            }
        }
        public string Platform
        {
            get { return _Platform; }
            set
            {
                _Platform = value;
                OnPropertyChanged("Platform");

            }
        }
        public string DeviceTypeField
        {
            get { return _DeviceTypeField; }
            set
            {
                _DeviceTypeField = value;
                OnPropertyChanged("DeviceTypeField");

            }
        }
        public string SettingsNameField
        {
            get { return _SettingsNameField; }
            set
            {
                _SettingsNameField = value;
                OnPropertyChanged("SettingsIDField");

            }
        }
        public string PhotoField
        {
            get { return _PhotoField; }
            set
            {
                _PhotoField = value;
                OnPropertyChanged("PhotoField");

            }
        }
        public string CreatedOnField
        {
            get { return _CreatedOnField; }
            set
            {
                _CreatedOnField = value;
                OnPropertyChanged("CreatedOnField");

            }
        }
        public bool CheckAll
        {
            get { return _CheckAll; }
            set
            {
                _CheckAll = value;
                OnPropertyChanged("CheckAll");

            }
        }
        public bool DivCheck
        {
            get { return _DivCheck; }
            set
            {
                _DivCheck = value;
                OnPropertyChanged("DivCheck");

            }
        }
        /// <summary>
        /// The constructor creates every command, each one wrapping one of the handler methods
        /// below.
        /// </summary>
        public RelayCommand<object> RefreshSettings { get; set; }
        public RelayCommand<object> ActiveCommand { get; set; }
        public RelayCommand<object> DeActiveCommand { get; set; }
        public RelayCommand<object> CheckStatus { get; set; }
        public RelayCommand<object> DeviceAllChecked { get; set; }
        public RelayCommand<object> SearchSubmit { get; set; }
        public RelayCommand<object> ClearCommand { get; set; }
        public RelayCommand<object> EditDevice { get; set; }
        public RelayCommand<object> DeviceChange { get; set; }
        public RelayCommand<object> DownloadSettings { get; set; }
        public RelayCommand<object> ViewDevice { get; set; }

        public RelayCommand<object> ReportDevice { get; set; }
        public RelayCommand<object> DeleteDevice { get; set; }

        #endregion

        #region methods
        /// <summary>
        /// Devices are added by OnDeviceChecked and by select-all, and only Update empties the
        /// list, by replacing it after all of its requests succeed; unticking a row removes
        /// nothing, and the same device can appear more than once.
        /// </summary>
        public List<Device> m_lstSelectedDevices = new List<Device>();

        /// <summary>
        /// Must be set by the owner before ViewDevice, EditDevice or ReportDevice run; while it is
        /// null those handlers throw, and the exception is caught and logged.
        /// </summary>
        public BELDAZO.MainWindow m_main;

        /// <summary>
        /// Commands are created before LoadDetails so the bindings find them, and SelRow is 0 so
        /// the first device request sends Activefilter=0.
        /// </summary>
        public DeviceViewModel()
        {
            try
            {
                // Gives bindings an empty, non-null collection until the background load replaces
                // it.
                DeviceList = new ObservableCollection<Device>();

                DeviceNames = new List<string>();
                RefreshSettings = new RelayCommand<object>(OnRefreshSettings);
                ActiveCommand = new RelayCommand<object>(OnActiveCommand);
                CheckStatus = new RelayCommand<object>(OnDeviceChecked);
                DeviceAllChecked = new RelayCommand<object>(OnDeviceAllChecked);
                DeActiveCommand = new RelayCommand<object>(OnDeActiveCommand);
                SearchSubmit = new RelayCommand<object>(OnSearchSubmit);
                ClearCommand = new RelayCommand<object>(OnClearCommand);
                EditDevice = new RelayCommand<object>(OnEditDevice);
                DownloadSettings = new RelayCommand<object>(OnDownloadSettings);
                DeviceChange = new RelayCommand<object>(OnDeviceChange);
                ViewDevice = new RelayCommand<object>(OnViewDevice);
                ReportDevice = new RelayCommand<object>(OnReportDevice);
                DeleteDevice = new RelayCommand<object>(OnDeleteDevice);

                SelRow = 0;
                // Starts the device load on a worker thread, then fetches the settings list
                // synchronously on the constructing thread.
                LoadDetails();
            }

            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceViewModel");
            }
        }
        /// <summary>
        /// Removes one device through the RemoveDevice call, shows the result, then reloads the
        /// grid on the calling thread; errors are logged and shown as a failed removal.
        /// </summary>
        private void OnDeleteDevice(object obj)
        {
            try
            {
                // Counts only the rows currently shown, which reflect the active filter and search
                // text.
                if (DeviceList.Count <= 1)
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.You_are_not_allowed_to_remove_);
                    messageWindow.ShowDialog();
                    return;
                }

                // The command parameter must be the row's Device; any other type throws
                // InvalidCastException, which the catch below handles.
                Device selectedDevice = (Device)obj;

                string baseURI = CommonSettings.SettingsBaseURI;
                string appName = CommonSettings.ApplicationName;
                string appKey = CommonSettings.Apikey;
                string removeDevice = "RemoveDevice";

                // The query values are joined without URL encoding, and the request runs on the
                // calling thread until the server answers.
                HttpWebRequest ActivateRequest = (HttpWebRequest)WebRequest.Create(CommonSettings.SettingsBaseURI + removeDevice + "?Appname=" + appName + "&Apikey=" + appKey + "&Userid=" + selectedDevice.userID
                    + "&ComputerID=" + selectedDevice.ComputerIDField);
                HttpWebResponse ActivateResponse = (HttpWebResponse)ActivateRequest.GetResponse();
                StreamReader ActivateSreader = new StreamReader(ActivateResponse.GetResponseStream());
                string ActivateSresult = ActivateSreader.ReadToEnd();
                // Only an exact, case-sensitive body of Success counts as removed; any other reply
                // shows the failure message, and the grid is reloaded in both cases.
                if (ActivateSresult == "Success")
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Device_removed_successfully);
                    messageWindow.ShowDialog();
                }
                else
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Failed_to_remove_device);
                    messageWindow.ShowDialog();
                }
                // Registers the calling thread as the latest loader, so any worker load still
                // running discards its result and the synchronous LoadDevice below publishes,
                // unless a newer LoadDeviceGrid call registers after it.
                lock (_deviceThreadLock)
                {
                    _latestDeviceThread = Thread.CurrentThread;
                }
                LoadDevice();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeleteDeviceInDeviceViewModel");
                Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Failed_to_remove_device);
                messageWindow.ShowDialog();
            }
        }
        /// <summary>
        /// Hands the device's ComputerIDField to the report view through CommonSettings.DeviceId,
        /// which is set before the view is created, then records EditDevice as the back target.
        /// </summary>
        private void OnReportDevice(object obj)
        {
            try
            {
                CommonSettings.DeviceId = ((Device)obj).ComputerIDField;
                Views.Report.DeviceSummary deviceSummary = new Views.Report.DeviceSummary();
                m_main.maincontainer.Navigate(deviceSummary);
                CommonSettings.BackObject = "EditDevice";
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnReportDeviceInDeviceViewModel");
            }
        }
        /// <summary>
        /// Passes the row through the shared CommonSettings.m_objDevice, which EditDevice also
        /// uses, so the last device chosen by either command is the one stored there.
        /// </summary>
        private void OnViewDevice(object obj)
        {
            try
            {
                CommonSettings.m_objDevice = (Device)obj;
                Views.Admin.DeviceInfo editdevice = new Views.Admin.DeviceInfo(m_main);
                m_main.maincontainer.Navigate(editdevice);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnViewDeviceInDeviceViewModel");
            }
        }
        private void OnDeviceChange(object obj)
        {
            try
            {
                int i = SelRow;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeviceChangeInDeviceViewModel");
            }
        }
        /// <summary>
        /// Exports the rows currently in DeviceList to a CSV file the user picks, so the file
        /// follows the active filter and search.
        /// </summary>
        private void OnDownloadSettings(object obj)
        {
            try
            {
                Microsoft.Win32.SaveFileDialog objImageDialog = new Microsoft.Win32.SaveFileDialog
                {
                    Filter = "CSV file (*.csv)|*.csv"
                };
                // ShowDialog returns a nullable bool; cancelling gives false and closing gives
                // null, and both skip the export without a message.
                bool? blnResult = objImageDialog.ShowDialog();
                if (blnResult == true)
                {
                    string filePath = objImageDialog.FileName;
                    StringBuilder stringBuilder = new StringBuilder();
                    stringBuilder.Append("Active,");
                    stringBuilder.Append("Platform,");
                    stringBuilder.Append("Device ID,");
                    stringBuilder.Append("Name,");
                    stringBuilder.Append("Settings,");
                    stringBuilder.Append("Photo,");
                    stringBuilder.Append("Created,");
                    // The header has seven columns, but each row below fills only the first five
                    // values, so Photo and Created stay empty.
                    stringBuilder.Append("\r\n");

                    for (int i = 0; i < DeviceList.Count; i++)
                    {
                        // Commas are removed rather than quoted, so a value of A,B is written as
                        // AB and stays in one column; a null IsActiveField, DeviceTypeField or
                        // ComputerIDField throws here and ends in the Failed_to_Save message.
                        stringBuilder.Append(DeviceList[i].IsActiveField.Replace(",", "") + ",");
                        stringBuilder.Append(DeviceList[i].DeviceTypeField.Replace(",", "") + ",");
                        stringBuilder.Append(DeviceList[i].ComputerIDField.Replace(",", "") + ",");
                        // A missing name or settings name is written as an empty cell, which keeps
                        // the column count the same on every row.
                        if (!string.IsNullOrEmpty(DeviceList[i].ComputerNameField))
                            stringBuilder.Append(DeviceList[i].ComputerNameField.Replace(",", "") + ",");
                        else
                            stringBuilder.Append("" + ",");
                        if (!string.IsNullOrEmpty(DeviceList[i].SettingsNameField))
                            stringBuilder.Append(DeviceList[i].SettingsNameField.Replace(",", "") + ",");
                        else
                            stringBuilder.Append("" + ",");
                        stringBuilder.Append("\r\n");
                    }
                    string strData = stringBuilder.ToString();
                    // Saving over an existing file replaces its contents.
                    File.WriteAllText(filePath, strData);
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Saved);
                    messageWindow.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDownloadSettingsInDeviceViewModel");
                Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Failed_to_Save);
                messageWindow.ShowDialog();
            }
        }
        /// <summary>
        /// Stores the row in CommonSettings.m_objDevice for the edit page and navigates m_main to
        /// it; failures are only logged.
        /// </summary>
        private void OnEditDevice(object obj)
        {
            try
            {
                CommonSettings.m_objDevice = (Device)obj;
                Views.Admin.EditDevice editdevice = new Views.Admin.EditDevice(m_main);
                m_main.maincontainer.Navigate(editdevice);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditDeviceInDeviceViewModel");
                string strErrorMessage = ex.Message;
            }
        }
        /// <summary>
        /// Clears the search text and reloads; the SelRow filter is kept.
        /// </summary>
        private void OnClearCommand(object obj)
        {
            try
            {
                SearchText = "";
                LoadDeviceGrid();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnClearCommandInDeviceViewModel");
            }
        }
        private void OnSearchSubmit(object obj)
        {
            try
            {
                LoadDeviceGrid();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSearchSubmitInDeviceViewModel");
            }
        }
        /// <summary>
        /// Deactivates the checked rows that are active, after checking that the user record has a
        /// subscription starting with A and at least one used activation.
        /// </summary>
        private void OnDeActiveCommand(object obj)
        {
            try
            {
                // Null comes back only when the user request or parsing threw, so this branch
                // covers network and format errors.
                BeldaZoUserInfoEx objBeldaZoUserInfoEx = GetCompleteUserInfo();
                if (objBeldaZoUserInfoEx == null)
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Invalid_User);
                    messageWindow.ShowDialog();
                    return;
                }
                int intActivatedDevicesCount = 0;
                // A null value converts to 0 and non-numeric text throws; because these
                // conversions come before the subscription check, a bad count is logged before any
                // message appears.
                int m_total = Convert.ToInt32(objBeldaZoUserInfoEx.activations);
                int m_cnt = Convert.ToInt32(objBeldaZoUserInfoEx.used);
                if (!objBeldaZoUserInfoEx.subscription.StartsWith("A"))
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.User_Activation_is_not_valid);
                    messageWindow.ShowDialog();
                    return;
                }
                // Here used is the number of activated devices; with 0 or less there is nothing to
                // deactivate.
                if (m_cnt <= 0)
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.No_devices_found_activated);
                    messageWindow.ShowDialog();
                    return;
                }
                string SelectedDevices = "";
                int value1 = 0;
                for (int i = 0; i < DeviceList.Count; i++)
                {
                    // Example: checked rows with statuses Yes (id 12), Yes (id 15) and No give
                    // SelectedDevices "12,15," and value1 = 2, and the No row counts as already
                    // deactivated.
                    bool divCheck = DeviceList[i].DivCheck;
                    string activeStatus = DeviceList[i].IsActiveField;
                    // Rows with a null or empty status are skipped and are not counted in either
                    // total.
                    if (!string.IsNullOrEmpty(activeStatus))
                    {
                        if (divCheck == true)
                        {
                            
                            if (activeStatus=="Yes")
                            {
                                string sDevice = DeviceList[i].IDField;
                                SelectedDevices = SelectedDevices + sDevice + ",";
                                value1 = value1 + 1;
                            }
                            else
                            {
                                intActivatedDevicesCount = intActivatedDevicesCount + 1;
                            }

                        }
                    }
                }
                // Removes the trailing comma left by the loop, so "12,15," becomes "12,15".
                SelectedDevices = SelectedDevices.Trim(new char[] { ',' });
                if (value1 == 0)
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Please_select_activated_device);
                    messageWindow.ShowDialog();
                    return;
                }
                string email = objBeldaZoUserInfoEx.email;
                string baseURI = CommonSettings.UserBaseURI;
                string deActivateService = "DeActivateDevices";
                string appName = CommonSettings.ApplicationName;
                string appKey = CommonSettings.ApiKey;
                // The user's email and the id list go into the query without URL encoding, against
                // UserBaseURI rather than SettingsBaseURI.
                HttpWebRequest ActivateRequest = (HttpWebRequest)WebRequest.Create(CommonSettings.UserBaseURI + deActivateService + "?Appname=" + appName + "&Apikey=" + appKey + "&Username=" + email
                    + "&devices=" + SelectedDevices);
                HttpWebResponse ActivateResponse = (HttpWebResponse)ActivateRequest.GetResponse();
                StreamReader ActivateSreader = new StreamReader(ActivateResponse.GetResponseStream());
                string ActivateSresult = ActivateSreader.ReadToEnd();
                // The message starts with the number deactivated and adds the already-deactivated
                // count only when it is above 0; any other reply is shown to the user word for
                // word.
                if (ActivateSresult == "Success")
                {
                    string showMessage = value1 + Resources._devices_deactivated_successfu;
                    if (intActivatedDevicesCount > 0)
                    {
                        showMessage = showMessage + intActivatedDevicesCount + Resources._devices_are_already_deactivat;
                    }
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(showMessage);
                    messageWindow.ShowDialog();
                    // The reload runs on a worker thread and rebuilds every row with DivCheck
                    // false, so all ticks clear afterwards.
                    LoadDeviceGrid();
                }
                else
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(ActivateSresult);
                    messageWindow.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeActiveCommandInDeviceViewModel");
            }
        }
        /// <summary>
        /// Replaces DeviceList with copies of every row, each with DivCheck set from CheckAll, so
        /// the grid rebinds to new objects instead of changed ones.
        /// </summary>
        private void OnDeviceAllChecked(object obj)
        {
            try
            {
                ObservableCollection<Device> lstDevice = new ObservableCollection<Device>();
                if (CheckAll == true)
                {
                    for (int i = 0; i < DeviceList.Count; i++)
                    {
                        // Only the nine properties assigned below are copied; anything else on
                        // Device takes its default value in the copy.
                        Device objdevice = new Device();
                        objdevice.ComputerIDField = DeviceList[i].ComputerIDField;
                        objdevice.CreatedOnField = DeviceList[i].CreatedOnField;
                        objdevice.DeviceTypeField = DeviceList[i].DeviceTypeField;
                        objdevice.IDField = DeviceList[i].IDField;
                        objdevice.IsActiveField = DeviceList[i].IsActiveField;
                        objdevice.PhotoField = DeviceList[i].PhotoField;
                        objdevice.SettingsNameField = DeviceList[i].SettingsNameField;
                        objdevice.ComputerNameField = DeviceList[i].ComputerNameField;
                        objdevice.userID = DeviceList[i].userID;
                        objdevice.DivCheck = true;
                        lstDevice.Add(objdevice);
                        // Ticking all appends these copies to m_lstSelectedDevices, while
                        // unticking all leaves that list as it is.
                        m_lstSelectedDevices.Add(objdevice);
                    }
                }
                else
                {
                    for (int i = 0; i < DeviceList.Count; i++)
                    {
                        Device objdevice = new Device();
                        objdevice.ComputerIDField = DeviceList[i].ComputerIDField;
                        objdevice.CreatedOnField = DeviceList[i].CreatedOnField;
                        objdevice.DeviceTypeField = DeviceList[i].DeviceTypeField;
                        objdevice.IDField = DeviceList[i].IDField;
                        objdevice.IsActiveField = DeviceList[i].IsActiveField;
                        objdevice.PhotoField = DeviceList[i].PhotoField;
                        objdevice.SettingsNameField = DeviceList[i].SettingsNameField;
                        objdevice.ComputerNameField = DeviceList[i].ComputerNameField;
                        objdevice.userID = DeviceList[i].userID;
                        objdevice.DivCheck = false;
                        lstDevice.Add(objdevice);
                    }
                }
                // This assignment does not touch _latestDeviceThread, so a device load that is
                // still running can replace these rows when it finishes.
                DeviceList = lstDevice;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeviceAllCheckedInDeviceViewModel");
            }
        }
        /// <summary>
        /// Runs Update on a new thread so the SettingName setter returns at once; Update catches
        /// and logs its own errors.
        /// </summary>
        private void UpdateSettings()
        {
            try
            {
                Thread t = new Thread(Update);
                t.Start();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "UpdateSettingsInDeviceViewModel");
            }
        }
        /// <summary>
        /// Sends one UpdateDevice request for each selected device, then empties the selection and
        /// reloads the grid; the reply bodies are read but not checked.
        /// </summary>
        private void Update()
        {
            try
            {
                if ((m_lstSelectedDevices != null) && (m_lstSelectedDevices.Count > 0))
                {
                    for (int i = 0; i < m_lstSelectedDevices.Count; i++)
                    {
                        string friendlyName = m_lstSelectedDevices[i].ComputerNameField;
                        // A null friendly name is sent as an empty Devicename value.
                        if (m_lstSelectedDevices[i].ComputerNameField == null)
                        {
                            friendlyName = "";
                        }
                        string baseURI = CommonSettings.SettingsBaseURI;
                        string updateDevice = "UpdateDevice";
                        string appName = CommonSettings.ApplicationName;
                        string appKey = CommonSettings.ApiKey;


                        // IDField must parse as an integer, for example "42" becomes 42; a
                        // non-numeric id or a null SettingName throws, which stops the remaining
                        // requests and skips the reset below.
                        HttpWebRequest DeviceUpdateRequest = (HttpWebRequest)WebRequest.Create(CommonSettings.SettingsBaseURI + updateDevice + "?appname=" + appName + "&apikey=" + appKey + "&Deviceid=" + Convert.ToInt32(m_lstSelectedDevices[i].IDField)
                              + "&Devicename=" + friendlyName + "&Settingid=" + SettingName.ID + "&Photourl=");
                        HttpWebResponse DeviceUpdateResponse = (HttpWebResponse)DeviceUpdateRequest.GetResponse();
                        StreamReader DeviceUpdateSreader = new StreamReader(DeviceUpdateResponse.GetResponseStream());
                        string DeviceUpdateSresult = DeviceUpdateSreader.ReadToEnd();
                    }
                    // Reached only after every request returned, so if one fails the whole
                    // selection stays and is sent again the next time SettingName is set,
                    // including the devices already updated.
                    m_lstSelectedDevices = new List<Device>();
                    LoadDeviceGrid();
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "UpdateInDeviceViewModel");
            }
        }
        /// <summary>
        /// Appends the row each time the command runs, whether the box was ticked or unticked, and
        /// does not check for duplicates.
        /// </summary>
        private void OnDeviceChecked(object obj)
        {
            try
            {
                Device selecteDevice = (Device)obj;
                m_lstSelectedDevices.Add(selecteDevice);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeviceCheckedInDeviceViewModel");
            }
        }
        /// <summary>
        /// Activates the checked inactive rows when the subscription starts with A and enough
        /// activations remain.
        /// </summary>
        private void OnActiveCommand(object obj)
        {
            try
            {
                BeldaZoUserInfoEx objBeldaZoUserInfoEx = GetCompleteUserInfo();
                if (objBeldaZoUserInfoEx == null)
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Invalid_User);
                    messageWindow.ShowDialog();
                    return;
                }
                int intAvailableActivations = 0;
                int intActivatedDevicesCount = 0;

                if (!objBeldaZoUserInfoEx.subscription.StartsWith("A"))
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.User_Activation_is_not_valid);
                    messageWindow.ShowDialog();
                    return;
                }
                int m_total = Convert.ToInt32(objBeldaZoUserInfoEx.activations);
                int m_cnt = Convert.ToInt32(objBeldaZoUserInfoEx.used);
                // Example: activations 5 and used 3 leave 2, so 3 checked inactive rows give
                // Not_enough_activations, and used equal to activations stops here at once.
                intAvailableActivations = m_total - m_cnt;
                if (intAvailableActivations <= 0)
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Not_enough_activations);
                    messageWindow.ShowDialog();
                    return;
                }
                string SelectedDevices = "";
                int value1 = 0;
                for (int i = 0; i < DeviceList.Count; i++)
                {
                    bool divCheck = DeviceList[i].DivCheck;
                    string activeStatus = DeviceList[i].IsActiveField;
                    if (!string.IsNullOrEmpty(activeStatus))
                    {
                        if (divCheck == true)
                        {
                            // Only a status of exactly No is selected; any other non-empty status,
                            // such as Yes, is counted as already activated.
                            if (activeStatus=="No")
                            {
                                string sDevice = DeviceList[i].IDField;
                                SelectedDevices = SelectedDevices + sDevice + ",";
                                value1 = value1 + 1;
                            }
                            else
                            {
                                intActivatedDevicesCount = intActivatedDevicesCount + 1;
                            }

                        }
                    }
                }
                SelectedDevices = SelectedDevices.Trim(new char[] { ',' });
                // This check runs before the zero check, and a selection of 0 always passes it
                // because available activations are above 0 at this point.
                if (value1 > intAvailableActivations)
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Not_enough_activations);
                    messageWindow.ShowDialog();
                    return;
                }
                if (value1 == 0)
                {
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Please_select_inactive_devices);
                    messageWindow.ShowDialog();
                    return;
                }
                string email = objBeldaZoUserInfoEx.email;
                string baseURI = CommonSettings.UserBaseURI;
                string activateService = "ActivateDevices";
                string appName = CommonSettings.ApplicationName;
                string appKey = CommonSettings.ApiKey;
                HttpWebRequest ActivateRequest = (HttpWebRequest)WebRequest.Create(CommonSettings.UserBaseURI + activateService + "?Appname=" + appName + "&Apikey=" + appKey + "&Username=" + email
                    + "&devices=" + SelectedDevices);
                HttpWebResponse ActivateResponse = (HttpWebResponse)ActivateRequest.GetResponse();
                StreamReader ActivateSreader = new StreamReader(ActivateResponse.GetResponseStream());
                string ActivateSresult = ActivateSreader.ReadToEnd();
                if (ActivateSresult == "Success")
                {
                    string showMessage = value1 + Resources._devices_activated_successfull;
                    // When some rows were already active, the combined message is shown in its own
                    // dialog here and then again by the dialog below.
                    if (intActivatedDevicesCount > 0)
                    {
                        showMessage = showMessage + intActivatedDevicesCount + Resources._devices_are_already_activated;
                        Views.Admin.MessageWindow msg = new Views.Admin.MessageWindow(showMessage);
                        msg.ShowDialog();
                    }
                    
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(showMessage);
                    messageWindow.ShowDialog();
                    LoadDeviceGrid();
                }
                else
                {
                    // Unlike deactivation, a failed reply shows a fixed resource message instead
                    // of the server's text.
                    Views.Admin.MessageWindow messageWindow = new Views.Admin.MessageWindow(Resources.Failed_to_activate_devices);
                    messageWindow.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnActiveCommandInDeviceViewModel");
            }
        }
        /// <summary>
        /// Fetches the full user record for the current username with RetreiveUserInfo, and
        /// JavaScriptSerializer maps the JSON fields to properties by name.
        /// </summary>
        private BeldaZoUserInfoEx GetCompleteUserInfo()
        {
            try
            {
                string username = CommonSettings.userInfo.username;
                string baseURI = CommonSettings.UserBaseURI;
                string retreiveUserInfo = "RetreiveUserInfo";
                string appName = CommonSettings.ApplicationName;
                string appKey = CommonSettings.ApiKey;
                HttpWebRequest UserRequest = (HttpWebRequest)WebRequest.Create(baseURI + retreiveUserInfo + "?Appname=" + appName + "&Apikey=" + appKey + "&Username=" + username);
                HttpWebResponse Userresponse = (HttpWebResponse)UserRequest.GetResponse();
                StreamReader Usersreader = new StreamReader(Userresponse.GetResponseStream());
                string Usersresult = Usersreader.ReadToEnd();
                BeldaZoUserInfoEx objBeldaZoUserInfoEx = new BeldaZoUserInfoEx();
                // Only a reply containing UserPassword is parsed. Any other reply yields a new,
                // empty BeldaZoUserInfoEx, not null; null comes back only when the request or
                // parsing throws.
                if (Usersresult.Contains("UserPassword"))
                {
                    System.Web.Script.Serialization.JavaScriptSerializer serializer =
                                    new System.Web.Script.Serialization.JavaScriptSerializer();
                    objBeldaZoUserInfoEx = serializer.Deserialize<BeldaZoUserInfoEx>(Usersresult);
                }
                return objBeldaZoUserInfoEx;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "GetCompleteUserInfoInDeviceViewModel");
                return null;
            }
        }
        /// <summary>
        /// Reloads the device grid, the filter names and the settings list.
        /// </summary>
        private void OnRefreshSettings(object obj)
        {
            try
            {
                LoadDetails();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnRefreshSettingsInDeviceViewModel");
            }
        }
        /// <summary>
        /// The grid thread starts first and the settings request then runs on the calling thread,
        /// so the grid may fill before or after SettingsList.
        /// </summary>
        public void LoadDetails()
        {
            try
            {
                LoadDeviceGrid();
                LoadDeviceNameList();
                LoadSettingsList();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDetailsInDeviceViewModel");
            }
        }
        /// <summary>
        /// Builds a new fixed list of five filter names on each call.
        /// </summary>
        public void LoadDeviceNameList()
        {
            try
            {
                List<string> DeviceNames = new List<string>();
                DeviceNames.Add("All");
                DeviceNames.Add("Active Only");
                DeviceNames.Add("Inactive Only");
                DeviceNames.Add("Windows Only");
                DeviceNames.Add("Android Only");
                this.DeviceNames = DeviceNames;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDeviceNameListInDeviceViewModel");
            }
        }
        /// <summary>
        /// Loads the user's settings with GetSettingsListComplete and copies each item's ID,
        /// FriendlyName and Description into SettingsList.
        /// </summary>
        public void LoadSettingsList()
        {
            try
            {
                Dictionary<int, string> M_temp = new Dictionary<int, string>();
                int deviceid = CommonSettings.userInfo.userID;
                string tocken = CommonSettings.Settingstocken;
                // The list is reset before the request, so a failed request leaves an empty list
                // rather than the old one.
                SettingsList = new List<SettingsData>();
                string baseURI = CommonSettings.SettingsBaseURI;
                string getsettings = "GetSettingsListComplete";
                string appName = CommonSettings.ApplicationName;
                string appKey = CommonSettings.ApiKey;
                HttpWebRequest DeviceRequests = (HttpWebRequest)WebRequest.Create(CommonSettings.SettingsBaseURI + getsettings + "?appname=" + appName + "&apikey=" + CommonSettings.Apikey + "&Userid=" + CommonSettings.userInfo.userID);
                HttpWebResponse Deviceresponses = (HttpWebResponse)DeviceRequests.GetResponse();
                StreamReader Devicesreaders = new StreamReader(Deviceresponses.GetResponseStream());
                string Devicesresults = Devicesreaders.ReadToEnd();
                List<SettingItemComplete> lstSetting = new List<SettingItemComplete>();
                // A reply without the text ID is not parsed and gives an empty list, and a JSON
                // null reply parses to null, which the check below skips.
                if (Devicesresults.Contains("ID"))
                {
                    System.Web.Script.Serialization.JavaScriptSerializer serializer =
                                    new System.Web.Script.Serialization.JavaScriptSerializer();
                    lstSetting = serializer.Deserialize<List<SettingItemComplete>>(Devicesresults);
                }
                if (lstSetting != null)
                {
                    foreach (SettingItemComplete master in lstSetting)
                    {
                        SettingsData set = new SettingsData();
                        set.ID = master.ID;
                        set.FriendlyName = master.FriendlyName;
                        set.Description = master.Description;
                        SettingsList.Add(set);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSettingsListInDeviceViewModel");
            }
        }
        /// <summary>
        /// Guards _latestDeviceThread, which names the only load allowed to publish its rows; it is
        /// read and written only while this lock is held.
        /// </summary>
        private readonly object _deviceThreadLock = new object();
        private Thread _latestDeviceThread;

        public void LoadDeviceGrid()
        {
            try
            {
                // Each call starts its own thread. Overlapping loads can finish in any order;
                // only the most recently started one assigns DeviceList.
                Thread t = new Thread(LoadDevice);
                // Recorded before Start so the new thread cannot reach its publish check before it
                // is registered.
                lock (_deviceThreadLock)
                {
                    _latestDeviceThread = t;
                }
                t.Start();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDeviceGridInDeviceViewModel");
            }
        }
        /// <summary>
        /// Fetches the devices with GetDevicesForUser and maps them into a new collection, then
        /// publishes it only if this thread is still the latest registered loader.
        /// </summary>
        private void LoadDevice()
        {
            try
            {
                int deviceid = CommonSettings.userInfo.userID;
                string tocken = CommonSettings.Settingstocken;
                string username = CommonSettings.userInfo.username;
                // SelRow and SearchText are read when the thread runs, not when it was started, so
                // a change made in between is already used.
                int optiontype = SelRow;
                string baseURI = CommonSettings.SettingsBaseURI;
                string getsettings = "GetDevicesForUser";
                string appName = CommonSettings.ApplicationName;
                string appKey = CommonSettings.ApiKey;
                HttpWebRequest DeviceRequests = (HttpWebRequest)WebRequest.Create(CommonSettings.SettingsBaseURI + getsettings + "?appname=" + appName + "&apikey=" + appKey + "&Userid=" + CommonSettings.userInfo.userID
                    + "&Username=" + username + "&Searchstr=" + SearchText + "&Activefilter=" + optiontype);
                HttpWebResponse Deviceresponses = (HttpWebResponse)DeviceRequests.GetResponse();
                StreamReader Devicesreaders = new StreamReader(Deviceresponses.GetResponseStream());
                string Devicesresults = Devicesreaders.ReadToEnd();
                List<DeviceRecord> lstDevice = new List<DeviceRecord>();
                // A reply without the text ID gives no rows, and if this thread is still the
                // latest, the grid is emptied.
                if (Devicesresults.Contains("ID"))
                {
                    System.Web.Script.Serialization.JavaScriptSerializer serializer =
                                    new System.Web.Script.Serialization.JavaScriptSerializer();
                    lstDevice = serializer.Deserialize<List<DeviceRecord>>(Devicesresults);
                }
                ObservableCollection<Device> DeviceList1 = new ObservableCollection<Device>();
                for (int i = 0; i < lstDevice.Count; i++)
                {
                    Device objdevice = new Device();
                    // The server's DeviceName becomes ComputerIDField and its FriendlyName becomes
                    // ComputerNameField.
                    objdevice.ComputerIDField = lstDevice[i].DeviceName;
                    objdevice.ComputerNameField = lstDevice[i].FriendlyName;
                    objdevice.CreatedOnField = lstDevice[i].CreatedOn;
                    objdevice.DeviceTypeField = lstDevice[i].DeviceType;
                    objdevice.IDField = lstDevice[i].ID;
                    objdevice.IsActiveField = lstDevice[i].IsActive;
                    objdevice.PhotoField = lstDevice[i].Photo;
                    objdevice.SettingsNameField = lstDevice[i].SettingsName;
                    objdevice.SettingsNameField = lstDevice[i].SettingsName;
                    objdevice.userID = lstDevice[i].UserID;
                    // Each reload clears every tick, while m_lstSelectedDevices keeps what it
                    // held.
                    objdevice.DivCheck = false;
                    DeviceList1.Add(objdevice);
                }
                lock (_deviceThreadLock)
                {
                    // Also true when OnDeleteDevice calls this method on the thread it registered;
                    // the assignment raises PropertyChanged on whichever thread runs here.
                    if (Thread.CurrentThread == _latestDeviceThread)
                    {
                        DeviceList = DeviceList1;
                    }
                }

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDeviceInDeviceViewModel");
            }
        }
        /// <summary>
        /// Returns the ID of the first setting whose FriendlyName matches exactly, for example
        /// "Default" matching the second entry with ID 7 gives 7, and -1 when nothing matches or
        /// SettingsList is null.
        /// </summary>
        private int GetSettingId(string settingname)
        {
            try
            {
                for (int i = 0; i < SettingsList.Count; i++)
                {
                    if (SettingsList[i].FriendlyName == settingname)
                    {
                        return SettingsList[i].ID;
                    }
                }
                return -1;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "GetSettingIdInDeviceViewModel");
                return -1;
            }
        }
        #endregion 

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Copies nothing and raises the event on the calling thread, which for device loads is a
        /// worker thread.
        /// </summary>
        private void OnPropertyChanged(String propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        /// <summary>
        /// Stores the value and raises the event only when Object.Equals finds a difference,
        /// returning true then; CallerMemberName supplies the calling property's name, so setting 5
        /// over 5 returns false and raises nothing.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] String propertyName = null)
        {
            if (Object.Equals(storage, value))
            {
                return false;
            }
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}
