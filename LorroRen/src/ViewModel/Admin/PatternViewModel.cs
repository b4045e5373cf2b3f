/*
 * Mirrors three match-mode flags in CommonSettings.m_settGUI.lockData, for the Blocked, WhiteList
 * and Programs lists, as pairs of bools: one Exact and one Pattern per list. The constructor reads
 * each flag and sets the pair so that exactly one of the two is true. After that, setting a
 * Pattern property writes its value straight into the flag. Setting an Exact property to true
 * clears the flag, and setting it to false leaves the flag unchanged.
 */
using System;
using System.ComponentModel;
using GalaSoft.MvvmLight.Command;


namespace BeldaZo.ViewModel.Admin
{
    public class PatternViewModel : INotifyPropertyChanged
    {
        private bool _WebExact;
        private bool _WebPattern;
        private bool _WhitelistExact;
        private bool _WhitelistPattern;
        private bool _AppExact;
        private bool _AppPattern;
        /// <summary>
        /// Only a true value writes to the flag (clearing it); false is a no-op for lockData,
        /// leaving WebPattern to set the flag.
        /// </summary>
        public bool WebExact
        {
            get
            {
                return _WebExact;
            }

            set
            {
                _WebExact = value;
                if (_WebExact)
                {
                    BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsMatchPatternForBlocked = false;
                }
                OnPropertyChanged("WebExact");
            }
        }

        /// <summary>
        /// Writes the flag unconditionally, so setting this to false clears pattern matching even
        /// if WebExact is also false.
        /// </summary>
        public bool WebPattern
        {
            get
            {
                return _WebPattern;
            }

            set
            {
                _WebPattern = value;
                BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsMatchPatternForBlocked = _WebPattern;
                OnPropertyChanged("WebPattern");
            }
        }

        public bool WhitelistExact
        {
            get
            {
                return _WhitelistExact;
            }

            set
            {
                _WhitelistExact = value;
                if (_WhitelistExact)
                {
                    BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsMatchPatternForWhiteList = false;
                }
                OnPropertyChanged("WhitelistExact");
            }
        }

        public bool WhitelistPattern
        {
            get
            {
                return _WhitelistPattern;
            }

            set
            {
                _WhitelistPattern = value;
                BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsMatchPatternForWhiteList = _WhitelistPattern;
                OnPropertyChanged("WhitelistPattern");
            }
        }

        public bool AppExact
        {
            get
            {
                return _AppExact;
            }

            set
            {
                _AppExact = value;
                if (_AppExact)
                {
                    BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsMatchPatternForPrograms = false;
                }
                OnPropertyChanged("AppExact");
            }
        }

        public bool AppPattern
        {
            get
            {
                return _AppPattern;
            }

            set
            {
                _AppPattern = value;
                BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsMatchPatternForPrograms = _AppPattern;
                OnPropertyChanged("AppPattern");
            }
        }


        /// <summary>
        /// Within each pair, Exact is set before Pattern, so the flag ends where it started.
        /// Example: if the flag is true, Exact=false writes nothing and Pattern=true writes true.
        /// If it is false, both writes store false.
        /// </summary>
        public PatternViewModel()
        {
            try
            {
                if(BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsMatchPatternForBlocked)
                {
                    WebExact = false;
                    WebPattern = true;
                }
                else
                {
                    WebExact = true;
                    WebPattern = false;
                }

                if(BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsMatchPatternForWhiteList)
                {
                    WhitelistExact = false;
                    WhitelistPattern = true;
                }
                else
                {
                    WhitelistExact = true;
                    WhitelistPattern = false;
                }

                if(BeldaZo.Common.CommonSettings.m_settGUI.lockData.IsMatchPatternForPrograms)
                {
                    AppExact = false;
                    AppPattern = true;
                }
                else
                {
                    AppExact = true;
                    AppPattern = false;
                }
            }
            catch(Exception exception)
            {
                // A missing m_settGUI or lockData lands here and is logged, leaving the later
                // pairs at their defaults of false.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(exception, "PatternViewModel");
            }
        }


        public event PropertyChangedEventHandler PropertyChanged;
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Compares with object.Equals and returns false without raising the event when the value
        /// is unchanged; otherwise it stores the value, raises the event and returns true.
        /// CallerMemberName fills propertyName with the calling member's name when the argument is
        /// omitted.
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
