/*
 * Exposes three lock switches (blocking of Task Manager, the registry editor and msconfig) to a
 * WPF view as bindable booleans that write straight through to the shared
 * CommonSettings.m_settGUI.lockData object. The constructor loads the current lock values through
 * the public setters, so each load writes the same values back into lockData and raises change
 * notifications. Three commands are created for the view's check events. Nothing here saves
 * lockData; changes live in the shared object.
 */
using BeldaZo.Common;
using LorroRen.Common;
using System;
using System.Windows;
using System.ComponentModel;
using System.IO.IsolatedStorage;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Views.Admin;
using Application = System.Windows.Application;
using Resources = LorroRen.Resources;
using MessageBox = System.Windows.MessageBox;

namespace BeldaZo.ViewModel.Admin
{
    public class SystemSettingsViewModel : INotifyPropertyChanged
    {
        public bool _TaskManager { get; set; }
        /// <summary>
        /// The setter writes the shared lock flag on every assignment, even when the value is
        /// unchanged, then notifies the view. The getter reads only the local backing value, so a
        /// change made to lockData elsewhere is not seen until the view model is rebuilt.
        /// </summary>
        public bool TaskManager
        {
            get
            {
                return _TaskManager;
            }
            set
            {
                _TaskManager = value;
                CommonSettings.m_settGUI.lockData.BlockTaskMgr = TaskManager;
                OnPropertyChanged("TaskManager");
            }
        }

        public bool _BlockRegistry { get; set; }
        public bool BlockRegistry
        {
            get
            {
                return _BlockRegistry;
            }
            set
            {
                _BlockRegistry = value;
                CommonSettings.m_settGUI.lockData.BlockRegistry = BlockRegistry;
                OnPropertyChanged("BlockRegistry");
            }
        }

        public bool _BlockCMS { get; set; }
        /// <summary>
        /// BlockCMS maps onto lockData.BlockMsConfig; the property name differs from the flag it
        /// writes.
        /// </summary>
        public bool BlockCMS
        {
            get
            {
                return _BlockCMS;
            }
            set
            {
                _BlockCMS = value;
                CommonSettings.m_settGUI.lockData.BlockMsConfig = BlockCMS;
                OnPropertyChanged("BlockCMS");
            }
        }

        public RelayCommand<object> TaskManagerChecked { get; set; }
        public RelayCommand<object> BlockRegistryChecked { get; set; }
        public RelayCommand<object> BlockCMSChecked { get; set; }

        /// <summary>
        /// If m_settGUI or lockData is null, the first read throws NullReferenceException. The
        /// error is logged, and every command from that point on stays null.
        /// </summary>
        public SystemSettingsViewModel()
        {
            try
            {
                TaskManager = CommonSettings.m_settGUI.lockData.BlockTaskMgr;
                BlockRegistry = CommonSettings.m_settGUI.lockData.BlockRegistry;
                BlockCMS = CommonSettings.m_settGUI.lockData.BlockMsConfig;
                TaskManagerChecked = new RelayCommand<object>(OnTaskManagerChecked);
                BlockRegistryChecked = new RelayCommand<object>(OnBlockRegistryChecked);
                BlockCMSChecked = new RelayCommand<object>(OnBlockCMSChecked);
            }
            catch (Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"SystemSettingsViewModel");
            }
        }

        #region "Events"

        private void OnBlockCMSChecked(object obj)
        {
           
        }
        private void OnBlockRegistryChecked(object obj)
        {
           
        }
        private void OnTaskManagerChecked(object obj)
        {

        }

        #endregion
        
        #region "INotifyPropertyChanged Members"

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged only when some view has subscribed.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        /// <summary>
        /// Compares with object.Equals and returns false without notifying when the value is
        /// unchanged. CallerMemberName supplies the calling property's name when none is passed.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value))
            {
                return false;
            }
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }

        #endregion
    }
}
