/*
 * Fetches the user's 30-day totals from the report service's Totals endpoint and turns them into
 * four fixed rows for web, app, call and SMS usage. The constructor runs the load once. The method
 * writes the backing field directly and raises no change notification, so a bound view sees the
 * list as filled during construction. TotUsage is the shape the JSON reply is read into, with
 * every total arriving as a string.
 */
using BeldaZo.Model;
using LorroRen.Common;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Runtime.CompilerServices;
using System.Web.Script.Serialization;

namespace BeldaZo.ViewModel.Report
{
    public class TotalUsageViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Holds the summary rows; empty when there is no user, when the reply is null, or when the
        /// request fails before the first row is added.
        /// </summary>
        private List<Usage> _usageList;

        /// <summary>
        /// The setter raises no notification, and the load method writes _usageList directly.
        /// </summary>
        public List<Usage> UsageList
        {
            get { return _usageList; }
            set { _usageList = value; }
        }

        #region Constructor
        public TotalUsageViewModel()
        {
            try
            {
                // LoadTotalusageList logs its own failures, so an error inside it does not reach
                // this catch.
                LoadTotalusageList();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTotalusageListInTotalUsageViewModel");
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Replaces _usageList with a new list, asks for totals over a fixed 30-day range and adds
        /// one row per category in a fixed order, ranked 1 to 4. Exceptions are logged and not
        /// rethrown.
        /// </summary>
        public void LoadTotalusageList()
        {
            try
            {
                string username = Common.CommonSettings.userInfo.username;
                int userid = Common.CommonSettings.userInfo.userID;
                _usageList = new List<Usage>();
                #region New Totals
                // A user id of 0 or less skips the request and leaves the list empty.
                if (userid > 0)
                {
                    var reportBaseUrl = Common.CommonSettings.ReportBaseURI;
                    string APPLICATIONNAME = Common.CommonSettings.ApplicationName;
                    string ApiKey = Common.CommonSettings.ApiKey;
                    // Range is fixed at 30 here, while the other report views take it from the
                    // command that was run.
                    var url = reportBaseUrl + "Totals" + "?appname=" + APPLICATIONNAME + "&apikey=" + ApiKey + "&Userid=" + userid + "&Range=" + 30 + "&Device=";
                    var httpWebRequest = (HttpWebRequest)WebRequest.Create(url);
                    // Synchronous call: construction waits until the response arrives or the
                    // request throws.
                    var httpResponse = httpWebRequest.GetResponse();
                    var streamReader = new StreamReader(httpResponse.GetResponseStream());
                    var result = streamReader.ReadToEnd();
                    var serializer = new JavaScriptSerializer();
                    // The JSON object is mapped onto TotUsage by property name; a reply of null
                    // adds no rows.
                    var restotal = serializer.Deserialize<TotUsage>(result);

                    if (restotal != null)
                    {
                        Usage totalweb = new Usage();
                        totalweb.SINumber = 1;
                        totalweb.Category = "Web Usage Total";
                        // Convert.ToInt32 gives 0 for a null total and throws on text that is not
                        // a whole number, which stops the method with only the rows added so far.
                        // If AppUsageTotal were "12.5", only the web row would remain.
                        totalweb.Count = Convert.ToInt32(restotal.WebUsageTotal);
                        _usageList.Add(totalweb);
                        Usage totalapp = new Usage();
                        totalapp.SINumber = 2;
                        totalapp.Category = "App Usage Total";
                        totalapp.Count = Convert.ToInt32(restotal.AppUsageTotal);
                        _usageList.Add(totalapp);
                        Usage totalcall = new Usage();
                        totalcall.SINumber = 3;
                        totalcall.Category = "Call Usage Total";
                        totalcall.Count = Convert.ToInt32(restotal.CallTotal);
                        _usageList.Add(totalcall);
                        Usage totalsms = new Usage();
                        totalsms.SINumber = 4;
                        totalsms.Category = "SMS Usage Total";
                        totalsms.Count = Convert.ToInt32(restotal.SMSTotal);
                        _usageList.Add(totalsms);
                    }
                }
                #endregion
            }
            catch (Exception ex)
            { ErrorAnalytics.ErrorLogAnalytics(ex, "LoadTotalusageListInTotalUsageViewModel"); }
        }
        #endregion
        #region INotifyPropertyChanged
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
        /// Stores the value and raises PropertyChanged under the calling property's name only when
        /// it differs by Equals, returning whether it changed.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value,
    [CallerMemberName] string propertyName = null)
        {
            if (Equals(storage, value))
            {
                return false;
            }

            storage = value;
            // Ensure the property name matches the calling property
            OnPropertyChanged(propertyName);

            return true;
        }
        #endregion

        /// <summary>
        /// Reply shape for the Totals endpoint. JavaScriptSerializer fills these string properties
        /// by name, and the load method converts the four usage totals it displays to int.
        /// </summary>
        public class TotUsage
        {
            public string WebUsageTotal { get; set; }
            public string WebBlockingTotal { get; set; }
            public string AppUsageTotal { get; set; }
            public string AppBlockingTotal { get; set; }
            public string CallTotal { get; set; }
            public string CallBlockingTotal { get; set; }
            public string SMSTotal { get; set; }
        }
    }
}
