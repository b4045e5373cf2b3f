/*
 * The main application window: a hosting frame whose page is switched by menu and toolbar click
 * handlers, plus a side submenu whose visibility and the grid column of the content container are
 * adjusted alongside each switch. Edition ("H" or "E" in CommonSettings.userInfo.product) and the
 * free-level flag CommonSettings.bFreeLevel, both shared static state, decide which page most
 * handlers open. On construction the window synchronously fetches the user's settings list from a
 * web service into CommonSettings.settingsId and then navigates to a start page. Back navigation
 * does not use the frame journal; it maps the string in CommonSettings.BackObject to a page. Every
 * handler except one catches its exceptions and reports them through ErrorAnalytics with a
 * handler-specific tag.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using BeldaZo.Common;
using LorroRen.Common;
using LorroRen.Model;
using LorroRen.Views.Admin;
using LorroRen.Views.Report;
using Microsoft.Win32;
using BELDAZO.Views.Admin;
using BeldaZo.Model;

namespace BELDAZO
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Builds the window, sets the edition title, loads the settings ID, then shows either the
        /// free-usage report (free level) or the home page.
        /// </summary>
        public MainWindow()
        {
            // Must run first so that maincontainer, Submenu and the other named XAML elements
            // exist before the code below touches them.
            InitializeComponent();
            // Product codes other than "H" or "E" leave the title defined in XAML unchanged.
            if (CommonSettings.userInfo.product == "H")
                this.Title = "BeldaZo - Home Edition";
            else if (CommonSettings.userInfo.product == "E")
                this.Title = "BeldaZo - Enterprise Edition";

            // Runs before any page is created, so CommonSettings.settingsId is already filled when
            // the start page is constructed; the web call blocks the UI thread until it answers or
            // fails.
            GetSettingsID();
            // The frame's own back/forward bar is hidden; going back is handled by Back_Click
            // through CommonSettings.BackObject instead.
            maincontainer.NavigationUIVisibility = System.Windows.Navigation.NavigationUIVisibility.Hidden;
            if (CommonSettings.bFreeLevel == true)
            {
                // Free-level start clears the history flag before the free-usage page is built;
                // Graph_Click sets it to true when the same page is opened later from the menu.
                CommonSettings.bHistoryreport = false;
                var p = new AdminFreeUsageReport(this);
                maincontainer.Navigate(p);
            }
            else
            {
                // Non-free users start on the home page, whatever the edition.
                var p = new Home(this);
                maincontainer.Navigate(p);
            }
        }
        /// <summary>
        /// Shuts down the whole application when the window is closed by the user (title bar,
        /// Alt+F4) instead of by code calling Close().
        /// </summary>
        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            // Walks the current call stack and looks for a frame whose method is Window.Close; if
            // found, the close came from code, for example when the program swaps this window for
            // another.
            bool isCloseCalled = new StackTrace().GetFrames().FirstOrDefault(x => x.GetMethod() == typeof(Window).GetMethod("Close")) != null;
            // Only a user-initiated close ends the application, so closing this window from code
            // leaves the process running.
            if (!isCloseCalled)
            {
                LorroRen.App.Current.Shutdown();
            }
            // Called in both cases so the normal closing logic still runs and e.Cancel keeps its
            // effect.
            base.OnClosing(e);
        }


        /// <summary>
        /// Downloads the complete settings list for the current user and stores the ID of the last
        /// item in CommonSettings.settingsId; any failure is logged and leaves settingsId as it
        /// was.
        /// </summary>
        public void GetSettingsID()
        {
            try
            {
                string Settings_baseuri = CommonSettings.SettingsBaseURI;
                string fn_settings = "GetSettingsListComplete";
                string appname = CommonSettings.ApplicationName;
                string apikey = CommonSettings.ApiKey;
                // The query string carries the application name, API key and user ID; the service
                // endpoint is the base URI followed by the function name.
                var postRequest = System.Net.WebRequest.Create(Settings_baseuri + fn_settings + "?appname=" + appname + "&apikey=" + apikey + "&Userid=" + CommonSettings.userInfo.userID);
                // Reads the whole response body synchronously as text; a non-success HTTP status
                // makes GetResponse throw, which lands in the catch below.
                string results = new System.IO.StreamReader(((System.Net.HttpWebRequest)postRequest).GetResponse().GetResponseStream()).ReadToEnd();
                List<SettingItemComplete> notifications = new List<SettingItemComplete>();
                // A body without the text "ID" (an empty JSON list, for example) is not
                // deserialized and the list stays empty, so the loop does nothing.
                if (results.Contains("ID"))
                {
                    JavaScriptSerializer serial = new JavaScriptSerializer();
                    notifications = serial.Deserialize<List<SettingItemComplete>>(results);
                }
                // Deserialize can return null for a JSON null body, so the loop is guarded.
                if (notifications != null)
                {
                    // Each iteration overwrites CommonSettings.settingsId, so with items whose IDs
                    // are 3 then 7 the stored value ends as 7; an empty list leaves it unchanged.
                    foreach (var notification in notifications)
                    {
                        SettingsData item = new SettingsData();

                        item.ID = notification.ID;
                        item.FriendlyName = notification.FriendlyName;
                        item.Description = notification.Description;
                        CommonSettings.settingsId = item.ID;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Menu_ClickInMainWindowPage");
            }
        }

        /// <summary>
        /// Called after each frame navigation; it currently performs no work.
        /// </summary>
        private void maincontainer_Navigated(object sender, NavigationEventArgs e)
        {

        }

        /// <summary>
        /// Opens the side submenu and shifts the content container to grid column 2 so it sits
        /// beside the submenu.
        /// </summary>
        private void Menu_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The Home edition hides the Enterprise-only entries and relabels WebReport as
                // "Reports"; Hidden, unlike Collapsed, keeps their layout space.
                if (CommonSettings.userInfo.product == "H")
                {
                    Submenu.Visibility = System.Windows.Visibility.Visible;
                    Devices.Visibility = System.Windows.Visibility.Hidden;
                    ReportDashboard.Visibility = System.Windows.Visibility.Hidden;
                    AppReport.Visibility = System.Windows.Visibility.Hidden;
                    CallReport.Visibility = System.Windows.Visibility.Hidden;
                    smsReport.Visibility = System.Windows.Visibility.Hidden;
                    UsageReport.Visibility = System.Windows.Visibility.Hidden;
                    BlockingReport.Visibility = System.Windows.Visibility.Hidden;
                    Devicesreport.Visibility = System.Windows.Visibility.Hidden;
                    WebReport.Content = "Reports";
                    // Column 2 makes room for the open submenu; every handler that closes the
                    // submenu puts the container back in column 1.
                    Container.SetValue(Grid.ColumnProperty, 2);
                }
                else if (CommonSettings.userInfo.product == "E")
                {
                    // The Enterprise edition shows the submenu with all entries as they are.
                    Submenu.Visibility = System.Windows.Visibility.Visible;
                    Container.SetValue(Grid.ColumnProperty, 2);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Menu_ClickInMainWindowPage");
            }
        }

        /// <summary>
        /// Closes the submenu and returns the content container to column 1.
        /// </summary>
        private void subMenu_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "subMenu_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the admin home page and closes the submenu; the same pattern of navigate, hide
        /// submenu and reset to column 1 is repeated by the report handlers below.
        /// </summary>
        private void AdminDashBoard_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new AdminHome(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "AdminDashBoard_ClickInMainWindow");
            }
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Opens the report home page; all report pages receive this window so they can drive it
        /// back.
        /// </summary>
        private void ReportDashboard_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new ReportHome(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "ReportDashboard_ClickInMainWindow");
            }
        }

        private void Button_Click_1(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Home edition opens the simple report, Enterprise the admin web report; any other product
        /// code does nothing.
        /// </summary>
        private void WebReport_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (CommonSettings.userInfo.product == "H")
                {
                    var p = new SimpleReport(this);
                    maincontainer.Navigate(p);
                    Submenu.Visibility = System.Windows.Visibility.Hidden;
                    Container.SetValue(Grid.ColumnProperty, 1);
                }
                else if (CommonSettings.userInfo.product == "E")
                {
                    var p = new AdminWebReport(this);
                    maincontainer.Navigate(p);
                    Submenu.Visibility = System.Windows.Visibility.Hidden;
                    Container.SetValue(Grid.ColumnProperty, 1);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "WebReport_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the app report page and closes the submenu.
        /// </summary>
        private void AppReport_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new AdminAppReport(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "AppReport_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the call report page and closes the submenu.
        /// </summary>
        private void CallReport_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new AdminCallReport(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "CallReport_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the SMS report page and closes the submenu.
        /// </summary>
        private void smsReport_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new AdminSmsReport(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "smsReport_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the usage report page and closes the submenu.
        /// </summary>
        private void UsageReport_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new AdminUsage(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "UsageReport_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the blocking report page and closes the submenu.
        /// </summary>
        private void BlockingReport_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new AdminBlocking(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "BlockingReport_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Same result as AdminDashBoard_Click, under a different log tag.
        /// </summary>
        private void Admin_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new AdminHome(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Admin_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Chooses the graph/report page from the free-level flag and the edition, giving four
        /// possible targets.
        /// </summary>
        private void Graph_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Free level: Home edition gets the admin web report, Enterprise the free-usage
                // report.
                if (CommonSettings.bFreeLevel == true)
                {
                    if (CommonSettings.userInfo.product == "H")
                    {
                        var p = new AdminWebReport(this);
                        maincontainer.Navigate(p);
                        Submenu.Visibility = System.Windows.Visibility.Hidden;
                        Container.SetValue(Grid.ColumnProperty, 1);
                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        var p = new AdminFreeUsageReport(this);
                        maincontainer.Navigate(p);
                        Submenu.Visibility = System.Windows.Visibility.Hidden;
                        Container.SetValue(Grid.ColumnProperty, 1);
                        // Set only after the page object is built, so anything the page's
                        // constructor reads sees the previous value of bHistoryreport.
                        CommonSettings.bHistoryreport = true;
                    }

                }
                else
                {
                    // Paid level: Home edition gets the simple report, Enterprise the report home
                    // page.
                    if (CommonSettings.userInfo.product == "H")
                    {
                        var p = new SimpleReport(this);
                        maincontainer.Navigate(p);
                        Submenu.Visibility = System.Windows.Visibility.Hidden;
                        Container.SetValue(Grid.ColumnProperty, 1);

                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        var p = new BELDAZO.ReportHome(this);
                        maincontainer.Navigate(p);
                        Submenu.Visibility = System.Windows.Visibility.Hidden;
                        Container.SetValue(Grid.ColumnProperty, 1);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Graph_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the user home page and closes the submenu.
        /// </summary>
        private void user_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new UserHome(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "user_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Shows the main submenu again and hides the user submenu, swapping one panel for the
        /// other without changing the container column.
        /// </summary>
        private void usersubMenu_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Submenu.Visibility = System.Windows.Visibility.Visible;
                UserSubMenu.Visibility = System.Windows.Visibility.Hidden;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "usersubMenu_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the account page but, unlike userAccount_Click, leaves the container in column 2
        /// and does not touch the submenu.
        /// </summary>
        private void Account_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new UserInfo(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 2);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Account_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the password page with the container in column 2 and the submenu left as it is.
        /// </summary>
        private void Password_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new ChangePassword(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 2);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Password_ClickInMainWindow");
            }
        }

        private void Button_Click_2(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Opens the in-app subscribe page with the container in column 2 and the submenu left as
        /// it is.
        /// </summary>
        private void Subscribe_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new Subscribe(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 2);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Subscribe_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the download page with the container in column 2 and the submenu left as it is.
        /// </summary>
        private void Download_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new Download(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 2);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Download_ClickInMainWindow");
            }
        }

        private void usersubMenu2_Click(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Opens the settings page without changing the container column or the submenu.
        /// </summary>
        private void Settings_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new Settings(this);
                maincontainer.Navigate(p);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Settings_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Same as Settings_Click under its own log tag.
        /// </summary>
        private void Settings_Click_1(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new Settings(this);
                maincontainer.Navigate(p);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Settings_Click_1InMainWindow");
            }
        }

        /// <summary>
        /// Opens the settings page but has no try/catch, so an exception from building or
        /// navigating is not logged here and propagates out of the handler.
        /// </summary>
        private void Button_Click_3(object sender, RoutedEventArgs e)
        {
            Settings p = new Settings(this);
            maincontainer.Navigate(p);
        }

        private void Button_Click_4(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Opens the fully qualified admin settings page, resets the container to column 1 and
        /// hides the submenu; the column is set before the submenu is hidden, in the reverse order
        /// of most handlers, with the same end state.
        /// </summary>
        private void Settings_Click_2(object sender, RoutedEventArgs e)
        {
            try
            {               
                var p = new BELDAZO.Views.Admin.Settings(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 1);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Settings_Click_2InMainWindow");
            }
        }

        /// <summary>
        /// Opens the device list page, resets the container to column 1 and hides the submenu.
        /// </summary>
        private void Devices_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new Devices(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 1);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Devices_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Same page as Account_Click, but with the container reset to column 1 and the submenu
        /// closed.
        /// </summary>
        private void userAccount_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new UserInfo(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 1);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "userAccount_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Same page as Password_Click, but with the container reset to column 1 and the submenu
        /// closed.
        /// </summary>
        private void userPassword_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new ChangePassword(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 1);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "userPassword_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Same page as Subscribe_Click, but with the container reset to column 1 and the submenu
        /// closed.
        /// </summary>
        private void userSubscribe_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new Subscribe(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 1);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "userSubscribe_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Same page as Download_Click, but with the container reset to column 1 and the submenu
        /// closed.
        /// </summary>
        private void userDownload_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new Download(this);
                maincontainer.Navigate(p);
                Container.SetValue(Grid.ColumnProperty, 1);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "userDownload_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the device report page from the other report namespace and closes the submenu.
        /// </summary>
        private void Devicesreport_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var p = new BeldaZo.Views.Report.AdminDeviceReport(this);
                maincontainer.Navigate(p);
                Submenu.Visibility = System.Windows.Visibility.Hidden;
                Container.SetValue(Grid.ColumnProperty, 1);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Devicesreport_ClickMainWindow");
            }
        }

        /// <summary>
        /// Opens the support site; Process.Start with a URL hands it to the shell, which opens the
        /// default browser.
        /// </summary>
        private void Support_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // If no handler for the URL exists, Process.Start throws and the error is only
                // logged.
                Process.Start("http://support.beldazo.example");
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Support_ClickInMainWindow");
            }
        }

        private void Suport_Click(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Opens the product's web home page in the default browser.
        /// </summary>
        private void WebHome_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Process.Start("http://beldazo.example");
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "WebHome_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the same web home page as WebHome_Click under a different log tag.
        /// </summary>
        private void SiteHome_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Process.Start("http://beldazo.example");
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SiteHome_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the online help page in the default browser.
        /// </summary>
        private void Help_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Process.Start("http://beldazo.example/help");
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Help_ClickInMainWindow");
            }
        }

        private void Support_Click_1(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Opens the external subscription site, unlike Subscribe_Click, which shows the in-app
        /// subscribe page.
        /// </summary>
        private void Subscribe_Click_1(object sender, RoutedEventArgs e)
        {
            try
            {
                Process.Start("http://subscribe.beldazo.example");
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Subscribe_Click_1InMainWindow");
            }
        }

        /// <summary>
        /// Goes back by looking up the string in CommonSettings.BackObject and navigating to the
        /// page mapped to it; the container column and submenu are left unchanged.
        /// </summary>
        private void Back_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Comparisons are exact and case-sensitive; a null or unlisted value matches no
                // branch and the button does nothing.
                if (CommonSettings.BackObject == "UserHome")
                {
                    var p = new AdminHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "UserInfo")
                {
                    var p = new UserHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "SimpleReport")
                {
                    var p = new SimpleReport(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "ChangePassword")
                {
                    // ChangePassword, Subscribe and Download all lead back to the user home page.
                    var p = new BELDAZO.Views.Admin.UserHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "Subscribe")
                {
                    var p = new BELDAZO.Views.Admin.UserHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "Download")
                {
                    var p = new BELDAZO.Views.Admin.UserHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "SettingsHome")
                {
                    // SettingsHome and Device both lead back to the admin home page.
                    var p = new AdminHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "Settings")
                {
                    var p = new Settings(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "Device")
                {
                    var p = new AdminHome(this);
                    maincontainer.Navigate(p);

                }
                else if (CommonSettings.BackObject == "EditDevice")
                {
                    // EditDevice and DeviceInfo both lead back to the device list.
                    var p = new Devices(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "DeviceInfo")
                {
                    var p = new Devices(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "SimpleSettingsWindow")
                {
                    // The only target built without a reference to this window.
                    var p = new SimpleSettingsWindow();
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "AdminApp")
                {
                    // AdminApp, AdminBlock, AdminCall, AdminSMS, AdminSummary and AdminUsage all
                    // return to the report home page.
                    var p = new ReportHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "AdminBlock")
                {
                    var p = new ReportHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "AdminCall")
                {
                    var p = new ReportHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "AdminDevice")
                {
                    // Edition-dependent: "H" returns to the simple report, "E" to the report home
                    // page, and any other code does nothing.
                    if (CommonSettings.userInfo.product == "H")
                    {
                        var p = new SimpleReport(this);
                        maincontainer.Navigate(p);

                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        var p = new ReportHome(this);
                        maincontainer.Navigate(p);
                    }
                }
                else if (CommonSettings.BackObject == "AdminSMS")
                {
                    var p = new ReportHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "AdminSummary")
                {
                    var p = new ReportHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "AdminUsage")
                {
                    var p = new ReportHome(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "AdminWeb")
                {
                    if (CommonSettings.userInfo.product == "H")
                    {
                        var p = new SimpleReport(this);
                        maincontainer.Navigate(p);
                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        var p = new ReportHome(this);
                        maincontainer.Navigate(p);
                    }
                }
                else if (CommonSettings.BackObject == "TopAppBlocked")
                {
                    // Drill-down pages of the blocking report return to AdminBlocking, except
                    // where the Home edition sends them to the simple report.
                    var p = new AdminBlocking(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "TopCallsBlocked")
                {
                    var p = new AdminBlocking(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "TopSitesBlocked")
                {
                    // For example, TopSitesBlocked with product "H" opens SimpleReport and with
                    // "E" opens AdminBlocking.
                    if (CommonSettings.userInfo.product == "H")
                    {
                        var p = new LorroRen.Views.Report.SimpleReport(this);
                        maincontainer.Navigate(p);
                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        var p = new AdminBlocking(this);
                        maincontainer.Navigate(p);
                    }
                }
                else if (CommonSettings.BackObject == "TopCategoryBlocked")
                {
                    if (CommonSettings.userInfo.product == "H")
                    {
                        var p = new LorroRen.Views.Report.SimpleReport(this);
                        maincontainer.Navigate(p);
                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        var p = new AdminBlocking(this);
                        maincontainer.Navigate(p);
                    }
                }
                else if (CommonSettings.BackObject == "TopDeviceBlocked")
                {
                    if (CommonSettings.userInfo.product == "H")
                    {
                        var p = new SimpleReport(this);
                        maincontainer.Navigate(p);
                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        var p = new AdminBlocking(this);
                        maincontainer.Navigate(p);
                    }
                }
                else if (CommonSettings.BackObject == "TopGroupsBlocked")
                {
                    var p = new AdminBlocking(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "TopKeywordBlocked")
                {
                    var p = new AdminBlocking(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "TopAppUsage")
                {
                    // Drill-down pages of the usage report return to AdminUsage.
                    var p = new AdminUsage(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "TopNumberUsage")
                {
                    var p = new AdminUsage(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "TopSiteUsage")
                {
                    // TopSiteUsage is the only usage entry that depends on the edition: "H" opens
                    // SimpleReport, "E" opens AdminUsage.
                    if (CommonSettings.userInfo.product == "H")
                    {
                        var p = new LorroRen.Views.Report.SimpleReport(this);
                        maincontainer.Navigate(p);
                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        var p = new AdminUsage(this);
                        maincontainer.Navigate(p);
                    }
                }
                else if (CommonSettings.BackObject == "TopSMSUsage")
                {
                    var p = new AdminUsage(this);
                    maincontainer.Navigate(p);
                }
                else if (CommonSettings.BackObject == "DeviceSummary")
                {
                    // Home edition returns to the simple report; Enterprise returns to the device
                    // report page.
                    if (CommonSettings.userInfo.product == "H")
                    {
                        var p = new SimpleReport(this);
                        maincontainer.Navigate(p);
                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        var p = new BeldaZo.Views.Report.AdminDeviceReport(this);
                        maincontainer.Navigate(p);
                    }

                }

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Back_ClickInMainWindow");
            }
        }

        /// <summary>
        /// Opens the settings screen that fits the edition: SettingsMain, built without this
        /// window, for "H" and the admin Settings page for "E"; both close the submenu and reset
        /// the container to column 1.
        /// </summary>
        private void Setting_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (CommonSettings.userInfo.product == "H")
                {
                    // Other product codes match neither branch and leave the current page shown.
                    var p = new BELDAZO.Views.Admin.SettingsMain();
                    maincontainer.Navigate(p);
                    Submenu.Visibility = System.Windows.Visibility.Hidden;
                    Container.SetValue(Grid.ColumnProperty, 1);

                }
                else if (CommonSettings.userInfo.product == "E")
                {
                    var p = new BELDAZO.Views.Admin.Settings(this);
                    maincontainer.Navigate(p);
                    Submenu.Visibility = System.Windows.Visibility.Hidden;
                    Container.SetValue(Grid.ColumnProperty, 1);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Setting_ClickInMainWindow");
            }
        }

    }
}
