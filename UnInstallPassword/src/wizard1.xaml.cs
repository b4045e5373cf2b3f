/*
 * First page of the uninstall wizard, hosted in the WizardWindow frame. When built, it reads the
 * registered-user file from the shared application-data folder. If no user is recorded, it shows
 * only the Uninstall button, so the user can uninstall without logging in. Otherwise Next leads to
 * the Wizard2 login page. Cancel and Uninstall each write their outcome ("fail" or "true") to the
 * shared result file and then shut the application down.
 */
namespace UnInstallPassword
{
    using BeldaZo.Common;
    using System;
    using System.IO;
    /// <summary>
    /// Interaction logic for Wizard1.xaml
    /// </summary>
    public partial class Wizard1 : System.Windows.Controls.Page
    {
        #region Initialization SECTION

        /// <summary>
        /// initialization object for mainWindow
        /// </summary>
        WizardWindow m_objwindow;


        /// <summary>
        /// Flag set when no user is registered and uninstall needs no login
        /// </summary>
        bool IsDIrectUninstall;

        /// <summary>
        /// Constructor to inite the windows
        /// </summary>
        public Wizard1(WizardWindow window)
        {
            InitializeComponent();
            this.m_objwindow = window;

            // A missing file, an empty file and a read error all return an empty string, so all
            // three count as "no registered user".
            string FileContent = LoadUserEmail();
            if (string.IsNullOrEmpty(FileContent))
            {
                // Swaps the normal Next/Cancel controls for the single Uninstall button, which is
                // the only way forward from this state.
                this.IsDIrectUninstall = true;
                this.LblNext.Visibility = System.Windows.Visibility.Hidden;
                this.Uninstall.Visibility = System.Windows.Visibility.Visible;
                this.Next.Visibility = System.Windows.Visibility.Hidden;
                this.Cancel.Visibility = System.Windows.Visibility.Hidden;
                
            }
            else
            {
                this.IsDIrectUninstall = false;
            }
            

        }

        /// <summary>
        /// Reads User Email (BELDAZO FILE) from CommonApplicationData folder
        /// </summary>
        private string LoadUserEmail()
        {
            try
            {
                string LostPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
                // The user file and the result file sit in the same folder under
                // CommonApplicationData, which is shared by all users of the machine.
                LostPath = Path.Combine(LostPath, @"Dratavex\BeldaZo\BeldaZoUser.txt");

                string strContent = string.Empty;
                if (File.Exists(LostPath))
                {
                    strContent = File.ReadAllText(LostPath);
                }
                return strContent;
            }
            catch (Exception ex)
            {
                // Any failure, such as a denied access, is reported as empty content, which sends
                // the caller down the direct-uninstall path.
                return string.Empty;
            }

        }

        #endregion initialization section

        #region UIEVENTS SECTION

        /// <summary>
        /// Navigates to the second window
        /// if user clicks the link
        /// </summary>
        private void Next_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                // The login page gets the same host window, so it can navigate the same frame, for
                // example back to a new Wizard1.
                Wizard2 objWizard2 = new Wizard2(this.m_objwindow);
                this.m_objwindow.mainContainer.Navigate(objWizard2);
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// cancel operation
        /// </summary>
        private void Cancel_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                // The dialog is modal, so "fail" is written and the application shut down only
                // after the user closes it.
                BeldaZo.Views.Admin.MessageWindow objMessageWindow = new BeldaZo.Views.Admin.MessageWindow("Uninstallation Canceled");
                objMessageWindow.ShowDialog();

                this.SaveResult("fail");
                System.Windows.Application.Current.Shutdown();

            }
            catch (Exception ex)
            {
            }
        }

        #endregion UIEVENTS SECTION

        #region RESULT SSECTION

        /// <summary>
        /// Save result to file (BeldaZo directory)
        /// saves both success and fail operation result.
        /// </summary>
        /// <param name="result"></param>
        private void SaveResult(string result)
        {
            try
            {
                string strPath = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), @"Dratavex\BeldaZo\BeldaZoUninstallResult.txt");

                // WriteAllText replaces any earlier content, so the last call wins. If the folder
                // is missing or unwritable, the exception is swallowed and no result is written.
                System.IO.File.WriteAllText(strPath, result);
            }
            catch (Exception ex)
            {
            }
        }

        #endregion RESULT SSECTION

        #region MACHINE ID SECTION

        /// <summary>
        /// funtion to init the machineid and regenerate if not valid
        /// </summary>
        private void InitMachineID()
        {
            try
            {
                // Reuses the stored machine identity only if it loads from the registry and passes
                // IsValid. For example, if it loads but is invalid, noNew becomes false and a new
                // identity is created. LoadUFromRegistry then runs in every case.
                bool noNew = CommonSettings.AuthInfo.LoadCFromRegistry();
                if (noNew)
                {
                    if (!CommonSettings.AuthInfo.IsValid())
                        noNew = false;
                }

                if (!noNew)
                {
                    CommonSettings.AuthInfo.CreateAsNew();
                }

                CommonSettings.AuthInfo.LoadUFromRegistry();
            }
            catch (Exception ex)
            {
            }
        }
        #endregion MACHINE ID SECTION

        #region UNINSTALL SECTION

        private void Uninstall_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                // Re-reads the file at click time instead of trusting the state captured in the
                // constructor.
                string FileContent = LoadUserEmail();
                if (string.IsNullOrEmpty(FileContent))
                {
                    // The result is written before the machine identity work and the shutdown, so
                    // it exists even if InitMachineID fails; that method swallows its own errors.
                    this.SaveResult("true");
                    this.InitMachineID();
                    System.Windows.Application.Current.Shutdown();
                }
            }
            catch(Exception ex)
            {
                throw;
            }


        }
        #endregion UNINSTALL SECTION
    }
}
