/*
 * Main window of the uninstall wizard. On creation it navigates its mainContainer frame to Wizard1
 * and passes itself along, so every page can move the same frame to the next page. Closing the
 * window shows a "Uninstallation Canceled" message.
 */
namespace UnInstallPassword
{
    using System;
    using BeldaZo.Views.Admin;
    /// <summary>
    /// Interaction logic for WizardWindow.xaml
    /// </summary>
    public partial class WizardWindow : System.Windows.Window
    {
        #region INIT SECTION
        public WizardWindow()
        {
            InitializeComponent();
            // The window reference lets Wizard1 and Wizard2 call mainContainer.Navigate on this
            // window.
            Wizard1 objWizard1 = new Wizard1(this);
            this.mainContainer.Navigate(objWizard1);

        }
        #endregion

        #region UI EVENTS
        private void Window_Closed(object sender, EventArgs e)
        {
            try
            {
                // Shown on every close of this window, since the handler does not check how the
                // wizard ended. Errors from the dialog are swallowed.
                BeldaZo.Views.Admin.MessageWindow objMessageWindow = new BeldaZo.Views.Admin.MessageWindow("Uninstallation Canceled");
                objMessageWindow.ShowDialog();

                
                
            }
            catch (Exception ex)
            {
            }
        }


        #endregion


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
                string strPath = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData),@"Dratavex\BeldaZo\BeldaZoUninstallResult.txt");

                System.IO.File.WriteAllText(strPath,result); 
            }
            catch (Exception ex)
            {
            }
        }

        #endregion RESULT SSECTION
    }
}
