using System;
using System.ComponentModel;
using System.Windows.Forms;
using BeldaZoTree;
using UInstComfirm.BeldaZoLogin;

namespace UInstComfirm
{
    /// <summary>
    /// Wait form. When shown it signs the user in through the BeldaZoLogin service in the background,
    /// then closes itself; Program reads IsLoggedInSuccessfully and IsRegisteredUser after
    /// Application.Run returns.
    /// </summary>
    public partial class Form1 : Form
    {
        private Service1Client client = null;
        private bool m_bCancelled;

        public string UserName { get; set; } = "";
        public string Password { get; set; } = "";
        /// <summary>"true" signs in without showing the form.</summary>
        public string Silent { get; set; } = "false";

        public bool IsLoggedInSuccessfully { get; private set; }
        public bool IsRegisteredUser { get; private set; }

        public Form1()
        {
            InitializeComponent();
        }

        /// <summary>
        /// In silent mode the form never shows: Application.Run makes its main form visible, so
        /// Visible = false set before it does not hold. The handle is still made, so that the
        /// sign-in starts from the message loop, as from Shown, and its completion can close the
        /// form and end Application.Run.
        /// </summary>
        protected override void SetVisibleCore(bool value)
        {
            if (value && Silent == "true")
            {
                value = false;
                if (!IsHandleCreated)
                {
                    CreateHandle();
                    BeginInvoke(new MethodInvoker(StartSignIn));
                }
            }
            base.SetVisibleCore(value);
        }

        private void Form1_Shown(object sender, EventArgs e)
        {
            StartSignIn();
        }

        private void StartSignIn()
        {
            m_bCancelled = false;
            backgroundWorker1.RunWorkerAsync();
        }

        private void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // Kept in a field so btnCancel can Abort the call from the UI thread.
                client = new Service1Client();
                // 006 holds no service token of its own; it sends the product token 002 keeps.
                IsLoggedInSuccessfully = client.ValidateUser(UserName, Password, MachineUniqueIDs.BeldaZoToken) > 0;
                if (IsLoggedInSuccessfully)
                {
                    // "Registered" is read as licensed: the service's IsLicenseValid for this user
                    // on this computer (the ComputerID the client keeps), not GetUser's Subscription.
                    MachineUniqueIDs ids = new MachineUniqueIDs();
                    ids.LoadCFromRegistry();
                    IsRegisteredUser = client.IsLicenseValid(UserName, ids.ComputerID, MachineUniqueIDs.BeldaZoToken) > 0;
                }
                client.Close();
            }
            catch (Exception)
            {
                // A failed or aborted call leaves what was found so far.
                if (client != null)
                    client.Abort();
            }
        }

        private void backgroundWorker1_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Cancellation discards whatever the worker found; the form closes either way.
            if (m_bCancelled)
            {
                IsLoggedInSuccessfully = false;
                IsRegisteredUser = false;
            }
            Close();
        }

        /// <summary>
        /// Does not close the form itself; it closes when the aborted worker completes.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            m_bCancelled = true;
            if (client != null)
                client.Abort();
        }
    }
}
