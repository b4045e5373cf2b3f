/*
 * Exposes three summary commands for the view to bind. Each handler body is empty, so executing
 * any of them changes no state. The class also carries the same change-notification helpers as the
 * report view models.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using GalaSoft.MvvmLight.Command;

namespace BeldaZo.ViewModel.Report
{
    public class DeviceSummaryViewModel:INotifyPropertyChanged
    {

        public RelayCommand<object> GenaralSummary { get; set; }
        public RelayCommand<object> UsageSummary { get; set; }
        public RelayCommand<object> BlockingSummary { get; set; }

        /// <summary>
        /// Only the command construction sits in the try block, and any failure there is logged
        /// through ErrorAnalytics.
        /// </summary>
        public DeviceSummaryViewModel()
        {
            try
            {
                GenaralSummary = new RelayCommand<object>(this.OnGenaralSummary);
                UsageSummary = new RelayCommand<object>(this.OnUsageSummary);
                BlockingSummary = new RelayCommand<object>(this.OnBlockingSummary);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex,"DeviceSummaryViewModel");
            }
        }

        private void OnBlockingSummary(object obj)
        {
           
        }

        private void OnUsageSummary(object obj)
        {
            
        }

        private void OnGenaralSummary(object obj)
        {
            
        }



        #region INotifyPropertyChanged implementation

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged only when a handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Returns false without notifying when object.Equals finds the values equal. Otherwise it
        /// stores the value and notifies under the caller's member name.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value))
            {
                return false;
            }

            storage = value;
            this.OnPropertyChanged(propertyName);
            return true;
        }
        #endregion
    }
}
