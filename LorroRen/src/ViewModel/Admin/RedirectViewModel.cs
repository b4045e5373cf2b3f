/*
 * Exposes the redirect address kept in lockData.RedirectURL as a single bindable property. The
 * constructor reads the stored value, and each later set writes straight back to the shared
 * settings, so no separate save step is needed.
 */
using System;
using System.ComponentModel;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Admin
{
    public class RedirectViewModel : INotifyPropertyChanged
    {
        private string _RedirectUrl;
        public string RedirectUrl
        {
            get
            {
                return _RedirectUrl;
            }
            // The shared setting is written before the view is notified; the initial assignment in
            // the constructor writes the same value back.
            set
            {
                _RedirectUrl = value;
                Common.CommonSettings.m_settGUI.lockData.RedirectURL = _RedirectUrl;
                OnPropertyChanged("RedirectUrl");
            }
        }

        /// <summary>
        /// Any exception while reading the shared settings is logged, and RedirectUrl stays null.
        /// </summary>
        public RedirectViewModel()
        {
            try
            {
                RedirectUrl = BeldaZo.Common.CommonSettings.m_settGUI.lockData.RedirectURL;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "RedirectViewModel");
            }
        }

        #region "INotifyPropertyChanged"
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Notifies only on a real change and returns whether one happened; RedirectUrl does not
        /// use it.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        #endregion
    }
}
