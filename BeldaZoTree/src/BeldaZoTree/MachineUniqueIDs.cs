using System;
using System.Security.Cryptography;
using Microsoft.Win32;
using System.Globalization;
using System.IO;
using System.Security.Principal;
using System.Security.Cryptography.X509Certificates;
using System.Net.NetworkInformation;
using System.Net;



namespace BeldaZoTree
{
  public class MachineUniqueIDs
  {
    public const string BeldaZoToken = "<BELDAZO_TOKEN>";
    const string BeldaZoINIFileName = "BeldaZo.ini";
    public const string BeldaZoSettingsCommonFolder = @"Dratavex\BeldaZo";
    /// <summary>
    /// Computer name
    /// </summary>
    public string MachineName = "";

    /// <summary>
    /// Date and time these IDs were created.
    /// </summary>
    string DateOfCreation = "";

    public int UserID;
    /// <summary>
    /// Email - the user identification
    /// </summary>
    public string Email = "";

    public string Version = "";
    public string IMLVersion = "";



    public bool IsInstantLogEnabled = false;
    /// <summary>
    /// Create new unique IDs of the computer
    /// </summary>
    public void CreateAsNew()
    {
      MachineName = Environment.MachineName;

      DateTime dtNow = DateTime.Now;
      DateOfCreation = dtNow.ToString("yyyyddMM_hhmmssff");

      SaveCIDToRegistry();
    }

    public bool IsTrialExpired()
    {
      try
      {
        if (!string.IsNullOrEmpty(DateOfCreation))
        {
          CultureInfo enUS = CultureInfo.InvariantCulture;
          DateTime dt = DateTime.ParseExact(DateOfCreation, "yyyyddMM_hhmmssff", enUS);

          TimeSpan delta = DateTime.Now.Subtract(dt);
          if (delta.TotalDays <= 30)
          {
            return false;
          }

        }

      }
      catch (Exception)
      {

      }
      return true;
    }
    /// <summary>
    /// Validating that this settings are valid : that they have been set
    /// using a current reference to this computer
    /// </summary>
    public bool IsValid()
    {
      if (Environment.MachineName.ToLower() == MachineName.ToLower())
      {
        return true;
      }
      return false;
    }
    #region HELPER_ENCODE_DECODE
    /// <summary>
    /// Convert this identificator to string
    /// </summary>
    public string ComputerID
    {
      get
      {
        string sId = DateOfCreation + ":" + MachineName;
        char[] charArray = sId.ToCharArray();
        int nIndex = charArray.Length - 1;
        if (nIndex > 49)
        {
          nIndex = 49;
        }
        if (charArray.Length > 50)
        {
          sId = new string(charArray, 0, nIndex);
        }
        return sId;
      }
    }

    string GetINIPath()
    {
      string sRetVal = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);

      sRetVal = Path.Combine(sRetVal, BeldaZoSettingsCommonFolder);

      if (!Directory.Exists(sRetVal))
      {
        Directory.CreateDirectory(sRetVal);
      }

      sRetVal = Path.Combine(sRetVal, BeldaZoINIFileName);

      return sRetVal;
    }

    bool SavetoINI(string skey, string value)
    {
      try
      {
        string sFileName = GetINIPath();
        IniFile iniFile = new IniFile();
        if (File.Exists(sFileName))
        {
          iniFile.Load(sFileName);
        }
        IniFile.IniSection sect = iniFile.AddSection("BeldaZoInfo");
        if (sect != null)
        {
          IniFile.IniSection.IniKey okey = sect.AddKey(skey);
          if (okey != null)
          {
            okey.Value = value;
          }
        }
        iniFile.Save(sFileName);
        return true;

      }
      catch (Exception)
      {

      }
      return false;
    }

    string LoadFromINI(string skey)
    {
      try
      {
        string sFileName = GetINIPath();

        IniFile iniFile = new IniFile();
        if (File.Exists(sFileName))
        {
          iniFile.Load(sFileName);

          IniFile.IniSection sect = iniFile.GetSection("BeldaZoInfo");
          if (sect != null)
          {
            IniFile.IniSection.IniKey okey = sect.GetKey(skey);
            if (okey != null)
            {
              return okey.Value;
            }
          }

        }

      }
      catch (Exception)
      {

      }

      return null;

    }

    /// <summary>
    /// Create primitive structure from compoter ID string (CID)
    /// </summary>
    public bool CFromComputerID(string compId, ref string date, ref string mach)
    {
      string[] strArr = compId.Split(new char[] { ':' });
      if (strArr.Length == 2)
      {
        date = strArr[0];
        mach = strArr[1];
        return true;
      }

      return false;
    }

    /// <summary>
    /// Save CID (ComputerID) encrypted to the settings INI file
    /// </summary>
    void SaveCIDToRegistry()
    {
      try
      {
        string sCID = this.ComputerID;

        sCID = CryptorEngine.Encrypt(sCID, true);

        SavetoINI("IMLC", sCID);
      }
      catch (Exception)
      {
      }
    }
    /// <summary>
    /// Save UID (user identificator) encrypted to the settings INI file
    /// </summary>
    public void SaveUIDToRegistry()
    {
      try
      {

        string sCID = UserID.ToString() + ":" + Email;

        sCID = CryptorEngine.Encrypt(sCID, true);

        SavetoINI("IMLU", sCID);
        SavetoINI("version", Version);

      }
      catch (Exception)
      {

      }
    }
    /// <summary>
    /// Load CID from the settings INI file.
    /// 
    /// if any error or the value does not exist, 
    /// 
    /// return false
    /// </summary>
    public bool LoadCFromRegistry()
    {
      bool bRetVal = false;
      try
      {
        string sCID = LoadFromINI("IMLC");
        if (!string.IsNullOrEmpty(sCID))
        {
          sCID = CryptorEngine.Decrypt(sCID, true);

          CFromComputerID(sCID, ref DateOfCreation, ref MachineName);



          if (!string.IsNullOrEmpty(DateOfCreation))
          {
            CultureInfo enUS = CultureInfo.InvariantCulture;
            DateTime dt = DateTime.ParseExact(DateOfCreation, "yyyyddMM_hhmmssff", enUS);

            TimeSpan delta = DateTime.Now.Subtract(dt);
            if (delta.TotalDays <= 7)
            {
              IsInstantLogEnabled = true;
            }

          }


          bRetVal = true;
        }
      }
      catch (Exception)
      {
        bRetVal = false;
      }
      return bRetVal;
    }
    /// <summary>
    /// Load User ID from the settings INI file
    /// </summary>
    public bool LoadUFromRegistry()
    {
      bool bRetVal = false;
      try
      {
        string sCID = LoadFromINI("IMLU");
        Version = LoadFromINI("version");
        IMLVersion = LoadFromINI("IMLVersion");

        if (String.IsNullOrEmpty(Version))
        {
          Version = "H";
        }
        if (!string.IsNullOrEmpty(sCID))
        {
          sCID = CryptorEngine.Decrypt(sCID, true);

          if (!string.IsNullOrEmpty(sCID))
          {
            string[] arrInfo = sCID.Split(new char[] { ':' });
            if (arrInfo.Length == 2)
            {
              UserID = Convert.ToInt32(arrInfo[0]);
              Email = arrInfo[1].Trim();

              string baseUrl = (GlobalSettings.ApiURLSetting ?? "https://api.filterservice.example/") + "IMLAdvancedUserSettings/";
              string method = "isSecuredConnection";
              string appName = "BeldaZoWindows";
              string apiKey = "<API_KEY>";

              //
              //We need to see if this user should use the secure communication
              //with the API server or not:
              //

              string url = baseUrl + method + "?appname=" + appName +
                        "&apikey=" + apiKey + "&UserName=" + Email;


              string response = "";
              try
              {
                response = new StreamReader(WebRequest.Create(url).GetResponse().GetResponseStream()).ReadToEnd();
              }
              catch (WebException)
              {
                //offline or the API server unreachable: the stored user stays loaded
              }

              if (response == "false")
              {
                //if the user does not require secured API access,
                //revert to the old URL
                GlobalSettings.ApiURL = GlobalSettings.ApiURLSetting ?? "http://api.filterservice.example/";
              }
            }
            SaveUIDToRegistry();
          }

          bRetVal = true;
        }
      }
      catch (Exception)
      {
        bRetVal = false;
      }

      return bRetVal;
    }

    #endregion
  }
}
