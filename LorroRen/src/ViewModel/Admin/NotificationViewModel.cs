/*
 * Binds three notification message strings and a show-notification flag to a view and mirrors each
 * into the static CommonSettings.m_settGUI.lockData object. The constructor reads the starting
 * values from lockData. After that, each setter updates its backing field, copies the value into
 * lockData and raises PropertyChanged so that bindings refresh.
 */
using GalaSoft.MvvmLight.Command;
using System;

namespace BeldaZo.ViewModel.Admin
{
    /// <summary>
    /// Message setters write straight into lockData, so every value the binding pushes takes effect
    /// at once, with no separate save step.
    /// </summary>
    public class NotificationViewModel : System.ComponentModel.INotifyPropertyChanged
    {
        private string _notify1;
        private string _notify2;
        private string _notify3;

        public string Notify1
        {
            get { return _notify1; }
            set
            {
                // The field is assigned first so the getter returns the new value when
                // PropertyChanged fires. Unlike SetProperty, this raises the event on every
                // assignment, even when the value is unchanged.
                _notify1 = value;

                BeldaZo.Common.CommonSettings.m_settGUI.lockData.NotificationMessage1 = _notify1;
                OnPropertyChanged("Notify1");
            }
        }

        public string Notify2
        {
            get { return _notify2; }
            set
            {
                _notify2 = value;

                BeldaZo.Common.CommonSettings.m_settGUI.lockData.NotificationMessage2 = _notify2;
                OnPropertyChanged("Notify2");
            }
        }

        public string Notify3
        {
            get { return _notify3; }
            set
            {
                _notify3 = value;

                BeldaZo.Common.CommonSettings.m_settGUI.lockData.NotificationMessage3 = _notify3;
                OnPropertyChanged("Notify3");
            }
        }

        public RelayCommand<object> Notify1Changed { get; set; }
        public RelayCommand<object> Notify2Changed { get; set; }

        private bool _notify;
        public bool Notify
        {
            get { return _notify; }
            set
            {
                _notify = value;
                // The flag goes through the same path as the messages: field, then lockData, then
                // the event.
                BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsShowNotification = _notify;
                OnPropertyChanged("Notify");
            }
        }

        public NotificationViewModel()
        {
            try
            {
                // Goes through the setters, so loading also writes the same values back into
                // lockData. If m_settGUI or lockData is null, the error is logged and the fields
                // stay null.
                Notify1 = BeldaZo.Common.CommonSettings.m_settGUI.lockData.NotificationMessage1;
                Notify2 = BeldaZo.Common.CommonSettings.m_settGUI.lockData.NotificationMessage2;
                Notify3 = BeldaZo.Common.CommonSettings.m_settGUI.lockData.NotificationMessage3;
                Notify = BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsShowNotification;

            }
            catch (Exception exception)
            {

                // Any exception from the loads is passed to the logger with this class name as its
                // label. The properties assigned before the throw keep their values.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(exception, "NotificationViewModel");
            }
        }
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        private void OnPropertyChanged(string propertyName)
        {
            // With no subscribers the event is null, so this check skips raising it.
            if (PropertyChanged != null)
                PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Equal values, including null against null under object.Equals, return false and raise
        /// nothing. CallerMemberName supplies the name of the calling property. For example, "A"
        /// replaced by "A" returns false, while "A" replaced by "B" stores "B", notifies and
        /// returns true.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [System.Runtime.CompilerServices.CallerMemberName] String propertyName = null)
        {
            if (object.Equals(storage, value)) return false;
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}
