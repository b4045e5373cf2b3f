/*
 * A window for choosing the UI culture from the resource folders next to the executable, and for
 * choosing what happens at startup. LoadSettingsAndShow reads the saved mode and culture from
 * isolated storage, shows the window if the mode or the caller asks for it, saves the result and
 * applies the culture to the current thread. When the window loads, it lists the cultures in a
 * fixed order, preselects the one closest to the saved culture and sets the radio button for the
 * saved mode. The radio buttons write StartupMode, which SaveSettings then stores.
 */
using LorroRen.Common;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.IsolatedStorage;
using System.Reflection;
using System.Threading;
using System.Windows;
using System.Xml;

namespace MultiLang
{
    /// <summary>
    /// Interaction logic for SelectLanguage.xaml
    /// </summary>
    public partial class SelectLanguage : Window
    {
        private static string[] SupportedCultures = new string[] { "de", "es", "fr", "ja", "ko", "pt", "ru", "tr","hi","en-US","bn-IN","ar-AE","zh","it" };
        /// <summary>
        /// Ranks how closely a listed culture matches the selected one. A higher value wins, so the
        /// order of the values matters.
        /// </summary>
        private enum enumCultureMatch
        {
            None = 0,
            Language = 1,
            Neutral = 2,
            Region = 3,
        }
        /// <summary>
        /// Stored in the settings file as its integer value, so reordering these entries would
        /// change what saved files mean.
        /// </summary>
        public enum enumStartupMode
        {
            UseDefaultCulture,
            UseSavedCulture,
            ShowDialog,
        }

        private enumStartupMode StartupMode;
        private CultureInfo SelectedCulture = null;
        List<CultureInfo> lstcultureinfo = new List<CultureInfo>();
        List<CultureInfo> lsttmpcultureinfo = new List<CultureInfo>();
        List<CultureInfo> lstculturemod = new List<CultureInfo>();
        /// <summary>
        /// rbDefault is only a starting value; SelectLanguage_Load checks the button that matches
        /// the loaded mode.
        /// </summary>
        public SelectLanguage()            
        {
            InitializeComponent();
            rbDefault.IsChecked = true;
        }

        public void LoadSettingsAndShow()
        {
            try
            {
                LoadSettingsAndShow(false);
            }
            catch (Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "LoadSettingsAndShowInSelectLanguage");
            }
        }
        /// <summary>
        /// ShowDialog blocks until the window closes. The culture is then read from the list and
        /// saved whether or not OK was pressed. Without ForceShow, a mode other than ShowDialog
        /// skips the window and applies the saved culture directly.
        /// </summary>
        public void LoadSettingsAndShow(bool ForceShow)
        {
            LoadSettings();
            if (ForceShow || StartupMode == enumStartupMode.ShowDialog)
            {
                ShowDialog();
                if (lstCultures.SelectedItem != null)
                {
                    SelectedCulture = (CultureInfo)lstCultures.SelectedItem;
                }
                SaveSettings();
            }
            // Only the current thread's UI culture changes, which is why a forced change says it
            // takes full effect at the next start.
            if (StartupMode != enumStartupMode.UseDefaultCulture && SelectedCulture != null)
            {
                Thread.CurrentThread.CurrentUICulture = SelectedCulture;
                if (ForceShow)
                {
                    MessageBox.Show("The settings have been saved.\r\nThe language change will take full effect the next time you start the program.", "Select language", MessageBoxButton.OK);
                }
            }
        }


        /// <summary>
        /// Starts from ShowDialog and the current UI culture, then lets the saved file override
        /// either value. A non-integer mode or an unknown culture name throws, and the exception
        /// reaches the caller.
        /// </summary>
        private void LoadSettings()
        {
            StartupMode = enumStartupMode.ShowDialog;
            SelectedCulture = Thread.CurrentThread.CurrentUICulture;

            IsolatedStorageFile f = IsolatedStorageFile.GetUserStoreForDomain();

            if (f.GetFileNames("CultureSettings.xml").Length != 0)
            {
                StreamReader sr = new StreamReader(new IsolatedStorageFileStream("CultureSettings.xml", FileMode.Open, f));
                XmlTextReader x = new XmlTextReader(sr);
                // A null resolver stops the reader from loading any external resources named in
                // the file.
                x.XmlResolver = null;

                while (x.Read())
                {
                    switch (x.Name)
                    {
                        case "StartupMode":
                            StartupMode = (enumStartupMode)int.Parse(x.ReadString());
                            break;
                        case "Culture":
                            CultureInfo ci = new CultureInfo(x.ReadString());
                            SelectedCulture = ci;
                            break;
                    }
                }

                x.Close();
                sr.Close();
            }

            f.Close();
        }

        private void SaveSettings()
        {
            IsolatedStorageFile f = IsolatedStorageFile.GetUserStoreForDomain();

            // FileMode.Create replaces any earlier file, so only the latest choice is kept.
            IsolatedStorageFileStream s = new IsolatedStorageFileStream("CultureSettings.xml", FileMode.Create, f);
            XmlTextWriter x = new XmlTextWriter(s, System.Text.Encoding.UTF8);
            x.Formatting = Formatting.Indented;

            x.WriteStartDocument();
            x.WriteStartElement("CultureSettings");

            x.WriteStartElement("StartupMode");
            // The mode chosen with the radio buttons, as its integer value.
            x.WriteString(((int)StartupMode).ToString());
            x.WriteEndElement();
            x.WriteStartElement("Culture");
            x.WriteString(SelectedCulture.Name);
            x.WriteEndElement();
            x.WriteEndElement();
            x.Flush();
            x.Close();

            s.Close();
            f.Close();
        }

      
       

        /// <summary>
        /// Needs LoadSettings to have run first, because it matches against SelectedCulture and
        /// sets the radio buttons from StartupMode.
        /// </summary>
        private void SelectLanguage_Load(object sender, EventArgs e)
        {
            enumCultureMatch SelectedMatch = enumCultureMatch.None;
            string path = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            List<String> dirlist = new List<string>();
            enumCultureMatch ThisMatch = enumCultureMatch.None;
            dirlist.AddRange(Directory.GetDirectories(path, "??"));
            dirlist.AddRange(Directory.GetDirectories(path, "??-??*"));
            // Folder names that CultureInfo rejects are skipped by the empty catch.
            foreach (string langpath in dirlist)
            {
                try
                {
                    CultureInfo LanguageCulture = new CultureInfo(System.IO.Path.GetFileName(langpath));
                    lstcultureinfo.Add(LanguageCulture);
                }
                catch
                {
                    ;
                }
            }
            // English goes first, Spanish goes second and Portuguese goes in ahead of Spanish;
            // everything else is appended. Example with the order en, es, pt, de: [en], then [en,
            // es], then [en, pt, es], then [en, pt, es, de].
            lstcultureinfo.Reverse();
            foreach (CultureInfo udf in lstcultureinfo)
            {
                if (udf.EnglishName.Contains("English"))
                {
                    lsttmpcultureinfo.Insert(0, udf);
                }
                else if (udf.EnglishName.Contains("Spanish") && lsttmpcultureinfo.Count > 0)
                {
                    lsttmpcultureinfo.Insert(1, udf);
                }
                else if(udf.EnglishName.Contains("Portuguese") && lsttmpcultureinfo.Count >1)
                {
                    lsttmpcultureinfo.Insert(1, udf);
                }
                else
                {
                    lsttmpcultureinfo.Add(udf);
                }
            }
            foreach (CultureInfo item in lsttmpcultureinfo)
            {
                lstCultures.Items.Add(item);
                if (SelectedCulture.Equals(item))
                {
                    ThisMatch = enumCultureMatch.Region;
                }
                else if (item.TwoLetterISOLanguageName == SelectedCulture.TwoLetterISOLanguageName)
                {
                    if (item.IsNeutralCulture)
                    {
                        ThisMatch = enumCultureMatch.Neutral;
                    }
                    else
                    {
                        ThisMatch = enumCultureMatch.Language;
                    }
                }
                // Selection moves only when the rank rises above the best so far, so among items
                // of equal rank the earliest listed stays selected.
                if (ThisMatch > SelectedMatch)
                {
                    SelectedMatch = ThisMatch;
                    lstCultures.SelectedItem = item;
                }
            }


            switch (StartupMode)
            {
                case enumStartupMode.ShowDialog:
                    this.rbShow.IsChecked = true;
                    break;
                case enumStartupMode.UseDefaultCulture:
                    this.rbDefault.IsChecked = true;
                    break;
                case enumStartupMode.UseSavedCulture:
                    this.rbSelected.IsChecked = true;
                    break;
            }


        }

        /// <summary>
        /// Stores the highlighted culture and closes, which lets ShowDialog in LoadSettingsAndShow
        /// return.
        /// </summary>
        private void btOK_Click(object sender, EventArgs e)
        {
            try
            {
                if (lstCultures.SelectedItem != null)
                {
                    SelectedCulture = (CultureInfo)lstCultures.SelectedItem;
                }
                Close();	
            }
            catch (Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "btOK_ClickInSelectLanguage");
            }
        }

        /// <summary>
        /// The first checked button, tested in the order Show, Selected, Default, decides the mode.
        /// </summary>
        private void OnStartup_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (this.rbShow.IsChecked == true)
                {
                    StartupMode = enumStartupMode.ShowDialog;
                }
                else if (this.rbSelected.IsChecked == true)
                {
                    StartupMode = enumStartupMode.UseSavedCulture;
                }
                else if (this.rbDefault.IsChecked == true)
                {
                    StartupMode = enumStartupMode.UseDefaultCulture;
                }
            }
            catch (Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "OnStartup_CheckedChangedInSelectLanguage");
            }
        }
    }

}
