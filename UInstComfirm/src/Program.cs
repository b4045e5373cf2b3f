/*
 * Reads a user name, password and optional silent flag from the command line, runs Form1 with
 * them, and turns the form's login results into the process exit code. When login succeeds, it
 * also writes "uninstall" into a message file under the common application data folder.
 */
using System;
using System.Windows.Forms;
using System.IO;

namespace UInstComfirm {
    static class Program {
        [STAThread]
        static int Main() {

            string userName = "";
            string password = "";
            string silent = "false";

            string[] ArgList = Environment.GetCommandLineArgs();
            // ArgList[0] is the program path, so at least two further arguments are needed;
            // otherwise the method returns 0 without showing any form.
            if (ArgList.Length > 2) {
                userName = ArgList[1];
                password = ArgList[2];
                if(ArgList.Length > 3) {
                    // Only a fourth argument of exactly "1", ignoring surrounding spaces, turns on
                    // silent mode.
                    if(ArgList[3].Trim() == "1")
                        silent= "true";
                }
            } 
            else  return 0 ;

            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            Form1 ffrm1 = new Form1();

            ffrm1.UserName = userName ;
            ffrm1.Password = password;
            ffrm1.Silent = silent;

            // Silent mode hides the form, hides its cancel button and shrinks it to one pixel
            // square.
            if (ffrm1.Silent == "true"){
                ffrm1.Visible = false;
                ffrm1.btnCancel.Visible = false;
                ffrm1.Height = 1;
                ffrm1.Width = 1;
            }

            Application.Run(ffrm1);

            int code;
            // The form's two flags map to exit code 2 when logged in and registered, 1 when logged
            // in only, and 0 otherwise.
            if (ffrm1.IsLoggedInSuccessfully && ffrm1.IsRegisteredUser)
                code = 2;//  for Registered user
            else
                code = ffrm1.IsLoggedInSuccessfully ? 1 : 0;

            if (code > 0)
            {
                // Any exception while writing the message file is swallowed, so the exit code is
                // returned either way.
                try 
                {
                    string messagePath = GetMessageFilePath();
                    File.WriteAllText(messagePath, "uninstall");
                }
                catch(Exception)
                {
                }
            }

            return code;
        }
        #region Message file path 
        private static string GetMessageFilePath()
        {
            string commonAppData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            commonAppData = System.IO.Path.Combine(commonAppData, @"Dratavex\BeldaZo\BeldaZoMsgs.txt");
                return commonAppData;
        }
        #endregion Message file path 
    
    }
}
