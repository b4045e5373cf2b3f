/*
 * Holds only change-notification plumbing: the PropertyChanged event, a null-checked
 * OnPropertyChanged, and SetProperty. SetProperty assigns and notifies only when object.Equals
 * reports a difference, then returns whether it did.
 */
namespace BeldaZo.ViewModel.User
{
    using GalaSoft.MvvmLight.Command;
    using LorroRen.Common;
    using LorroRen.Model;
    using System;
    using System.Web;
    public class UserRegisterViewModel : System.ComponentModel.INotifyPropertyChanged
    {
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {

            if (this.PropertyChanged != null)
                PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
        protected bool SetProperty<T>(ref T storage, T value, [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}
