/*
 * Provides only change-notification plumbing: an empty constructor, a PropertyChanged event and
 * the OnPropertyChanged and SetProperty helpers. The class has no properties or commands of its
 * own.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace BeldaZo.ViewModel.Report
{
    public class GeneralDeviceSummaryViewModel:INotifyPropertyChanged
    {
        public GeneralDeviceSummaryViewModel()
        {

        }


        #region INotifyPropertyChanged implementation

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Returns false without raising anything when object.Equals finds the values equal.
        /// Otherwise it stores the value and notifies under the caller's member name.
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
