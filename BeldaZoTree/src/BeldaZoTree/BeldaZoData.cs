using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;
using System.Globalization;

namespace BeldaZoTree
{
  [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
  [System.SerializableAttribute()]
  [System.Xml.Serialization.XmlRootAttribute("BeldaZoData")]
  public class BeldaZoData {

    List<BeldaZoTree.Category> BlockedListFld = new List<Category>();

    List<BeldaZoTree.Category> WhiteListFld = new List<Category>();

    List<BeldaZoTree.Category> PornListFld = new List<Category>();

    List<BeldaZoTree.Category> ProgramListFld = new List<Category>();
    List<BeldaZoTree.Category> CallsBlockedListFld = new List<Category>();

    bool IsBlockAllOthersFld = false;
    bool IsBlockAllOtherCallsFld = false;
    bool IsMatchPatternForBlockedFld = false;
    bool IsMatchPatternForWhiteListFld = false;
    bool IsMatchPatternForProgramsFld = false;
    List<ScheduleItem> ScheduleListFld = new List<ScheduleItem>();

    bool BlockTaskMgrFld = false;

    bool BlockRegistryFld = false;

    bool BlockMsConfigFld = false;

    bool IsShowNotificationFld = false;

    string NotificationMessage1Fld = "";

    string NotificationMessage2Fld = "";

    string NotificationMessage3Fld = "";

    string RedirectURLFld = "about:blank";

    private bool IsBeldaZoEnabledFld = true;

    private int LanguageIDFld = 1;

    [XmlIgnore]
    public bool IsSchedulerOn
    {
      get;
      set;
    }
    [XmlIgnore]
    public Dictionary<string, DateTime> TemporaryURLs = new Dictionary<string, DateTime>();

    [XmlIgnore]
    public string AppHWnd { get; set; }

    [XmlIgnore]
    public string strUsers { get; set; }
    #region methods

    //
    //removes all the expired urls
    //
    public void CheckForTemporaryURLExpiry()
    {
      DateTime current_time = DateTime.Now;

      List<string> del_Urls = new List<string>();

      foreach (string sUrl in TemporaryURLs.Keys)
      {
        if (TemporaryURLs[sUrl] <= current_time)
        {
          del_Urls.Add(sUrl);
        }
      }

      for (int i = 0; i < del_Urls.Count; i++)
      {
        TemporaryURLs.Remove(del_Urls[i]);
      }
    }

    public BeldaZoData()
    {
    }

    public int GetNextID(List<Category> lstItems)
    {
      int newId = 1;
      foreach (Category item in lstItems)
      {
        if (newId <= item.CategoryID)
        {
          newId = item.CategoryID + 1;
        }
      }

      return newId;

    }

    public int GetNextScheduleID()
    {
      int newId = 1;
      foreach (ScheduleItem item in ScheduleListFld)
      {
        if (newId <= item.ID)
        {
          newId = item.ID + 1;
        }
      }

      return newId;

    }

    string GetListCombined(int nType, int nLangID)
    {
      List<Category> pList = null;
      switch (nType)
      {
        case 1:
          pList = BlockedListFld;
          break;
        case 2:
          pList = PornListFld;
          break;
        case 3:
          pList = WhiteListFld;
          break;
        case 4:
          pList = ProgramListFld;
          break;
        case 5:
          pList = CallsBlockedListFld;
          break;
        default:
          pList = null;
          break;
      }

      string sOut = "";
      if (pList != null)
      {
        foreach (Category cat in pList)
        {
          foreach (var site in cat.Sites)
          {
            if (site.Checked)
            {
              sOut += "^" + site.GetText(nLangID);
            }
          }
        }
      }
      sOut = sOut.Trim('^');
      return sOut;
    }

    public string GetCategoryCombined(ref Category cat)
    {
      string sOut = "";
      foreach (var site in cat.Sites)
      {
        if (site.Checked)
        {
          sOut += "^" + site.GetText(LanguageIDFld);
        }
      }
      sOut = sOut.Trim('^');
      return sOut;
    }

    public string GetText(ref Category cat)
    {
      foreach (Descriptionitem itm in cat.Description)
      {
        if (LanguageIDFld == itm.LanguageID)
        {
          return itm.ItemText;
        }
      }

      if (cat.Description.Count > 0)
      {
        return cat.Description[0].ItemText;
      }

      return "";
    }

    public string GetText(ref Site st)
    {
      foreach (Descriptionitem itm in st.Description)
      {
        if (LanguageIDFld == itm.LanguageID)
        {
          return itm.ItemText;
        }
      }

      if (st.Description.Count > 0)
      {
        return st.Description[0].ItemText;
      }

      return "";
    }
    #endregion

    #region properties
    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public string WhiteListURL2
    {
      get
      {
        return GetListCombined(3, LanguageIDFld);
      }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public string BlockURL2
    {
      get
      {
        return GetListCombined(1, LanguageIDFld);
      }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public string PornURL2
    {
      get
      {
        return GetListCombined(2, LanguageIDFld);
      }
    }

    [System.Xml.Serialization.XmlIgnoreAttribute()]
    public string ProgramsStr2
    {
      get
      {
        return GetListCombined(4, LanguageIDFld);
      }
    }

    public List<Category> Blocked
    {
      get
      {
        return this.BlockedListFld;
      }
      set
      {
        this.BlockedListFld = value;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("IsMatchPatternForBlocked")]
    public bool IsMatchPatternForBlocked
    {
      set
      {
        this.IsMatchPatternForBlockedFld = value;

      }
      get
      {
        return this.IsMatchPatternForBlockedFld;
      }
    }

    public List<Category> WhiteList
    {
      get
      {
        return this.WhiteListFld;
      }

      set
      {
        this.WhiteListFld = value;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("IsMatchPatternForWhiteList")]
    public bool IsMatchPatternForWhiteList
    {
      set
      {
        this.IsMatchPatternForWhiteListFld = value;

      }
      get
      {
        return this.IsMatchPatternForWhiteListFld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("IsBlockAllOthers")]
    public bool IsBlockAllOthers
    {
      set
      {
        this.IsBlockAllOthersFld = value;

      }
      get
      {
        return this.IsBlockAllOthersFld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("IsBlockAllOtherCalls")]
    public bool IsBlockAllOtherCalls
    {
      set
      {
        this.IsBlockAllOtherCallsFld = value;

      }
      get
      {
        return this.IsBlockAllOtherCallsFld;
      }
    }

    public List<Category> PornSites
    {
      get
      {
        return this.PornListFld;
      }

      set
      {
        this.PornListFld = value;
      }
    }

    public List<Category> Programs
    {
      get
      {
        return this.ProgramListFld;
      }

      set
      {
        this.ProgramListFld = value;
      }
    }

    public List<Category> CallsBlocked
    {
      get
      {
        return this.CallsBlockedListFld;
      }

      set
      {
        this.CallsBlockedListFld = value;
      }
    }

    public Category GetSystemBlockingCategory()
    {
      Category cat = new Category();
      cat.CategoryID = 1;

      cat.Description.Add(new Descriptionitem(1, "System"));

      if (BlockTaskMgr)
      {
        Site s1 = new Site();
        s1.SiteID = cat.GetNextSiteID();
        s1.Description.Add(new Descriptionitem(1, "taskmgr.exe"));
        s1.Checked = true;
        cat.Sites.Add(s1);
      }

      if (BlockMsConfig)
      {
        Site s1 = new Site();
        s1.SiteID = cat.GetNextSiteID();
        s1.Description.Add(new Descriptionitem(1, "msconfig.exe"));
        s1.Checked = true;
        cat.Sites.Add(s1);
      }

      if (BlockRegistry)
      {
        Site s1 = new Site();
        s1.SiteID = cat.GetNextSiteID();
        s1.Description.Add(new Descriptionitem(1, "regedit.exe"));
        s1.Checked = true;
        cat.Sites.Add(s1);
      }

      return cat;
    }

    [System.Xml.Serialization.XmlElementAttribute("IsMatchPatternForPrograms")]
    public bool IsMatchPatternForPrograms
    {
      set
      {
        this.IsMatchPatternForProgramsFld = value;

      }
      get
      {
        return this.IsMatchPatternForProgramsFld;
      }
    }

    public List<ScheduleItem> Schedules
    {
      get
      {
        return this.ScheduleListFld;
      }

      set
      {
        this.ScheduleListFld = value;
      }


    }

    public int GetTotalMinutes(string sTime)
    {
      string[] arrTime = sTime.Split(new char[] { ':' });
      if (arrTime.Length == 2)
      {
        int nHour = Convert.ToInt32(arrTime[0]);
        int nMin = Convert.ToInt32(arrTime[1]);

        return nHour * 60 + nMin;
      }
      return 0;
    }

    public bool CheckScheduler()
    {
      string sDay = "";
      string sStart = "";
      string sStop = "";
      string sValue = "";
      int nCurrentDay = -1;
      int nDay = 0;
      bool blsDay = false;

      try
      {
        blsDay = false;
        if (ScheduleListFld.Count == 0)
        {
          blsDay = true;
          return blsDay;
        }

        foreach (ScheduleItem item in ScheduleListFld)
        {
          sDay = item.Day;
          sStart = item.Start;
          sStop = item.Stop;
          sValue = "False";
          switch (sDay)
          {
            case "Sunday":
              nDay = 1;
              break;
            case "Monday":
              nDay = 2;
              break;
            case "Tuesday":
              nDay = 3;
              break;
            case "Wednesday":
              nDay = 4;
              break;
            case "Thursday":
              nDay = 5;
              break;
            case "Friday":
              nDay = 6;
              break;
            case "Saturday":
              nDay = 7;
              break;
            case "WeekDays":
              nDay = 8;
              break;
            case "Every Day":
              nDay = 9;
              sValue = "True";
              break;
            default:
              nDay = 9;
              break;
          }

          //get current day (Sunday = 1 ... Saturday = 7)
          nCurrentDay = (int)DateTime.Now.DayOfWeek + 1;

          if (nDay == nCurrentDay)
          { //if current day is the same as the day value in combo box
            sValue = "True";
          }
          else if (nDay == 8)
          { // Weekdays value
            sValue = (nCurrentDay >= 2 && nCurrentDay <= 6) ? "True" : "False";
          }
          else if (nDay == 9)
          { //Every Day value
            sValue = "True";
          }

          if (sValue == "True")
          {
            //calculate total current start and stop times
            int nStart = GetTotalMinutes(sStart);
            int nEnd = GetTotalMinutes(sStop);

            DateTime dtNow = DateTime.Now;
            string sCTime = dtNow.Hour.ToString() + ":" + dtNow.Minute.ToString();
            int nCTime = GetTotalMinutes(sCTime);

            if (nCTime >= nStart && nCTime <= nEnd)
            {
              blsDay = true;
            }
            else
            {
              blsDay = false;
            }
          }
          else
          {
            blsDay = false;
          }
          if (blsDay)
            break;
        }          
      }
      catch (Exception)
      {
        return false;
      }
      return blsDay;

    }

    [System.Xml.Serialization.XmlElementAttribute("RedirectURL")]
    public string RedirectURL
    {
      set
      {
        this.RedirectURLFld = value;
      }

      get
      {
        return this.RedirectURLFld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("IsBeldaZoEnabled")]
    public bool IsBeldaZoEnabled
    {
      set
      {
        this.IsBeldaZoEnabledFld = value;
      }

      get
      {
        return this.IsBeldaZoEnabledFld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("BlockTaskMgr")]
    public bool BlockTaskMgr
    {
      set
      {
        this.BlockTaskMgrFld = value;
      }

      get
      {
        return this.BlockTaskMgrFld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("BlockRegistry")]
    public bool BlockRegistry
    {
      set
      {
        this.BlockRegistryFld = value;
      }

      get
      {
        return this.BlockRegistryFld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("BlockMsConfig")]
    public bool BlockMsConfig
    {
      set
      {
        this.BlockMsConfigFld = value;
      }

      get
      {
        return this.BlockMsConfigFld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("IsShowNotification")]
    public bool IsShowNotification
    {
      set
      {
        this.IsShowNotificationFld = value;
      }

      get
      {
        return this.IsShowNotificationFld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("NotificationMessage1")]
    public string NotificationMessage1
    {
      set
      {
        this.NotificationMessage1Fld = value;
      }

      get
      {
        return this.NotificationMessage1Fld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("NotificationMessage2")]
    public string NotificationMessage2
    {
      get
      {
        return this.NotificationMessage2Fld;
      }

      set
      {
        this.NotificationMessage2Fld = value;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("NotificationMessage3")]
    public string NotificationMessage3
    {
      get
      {
        return this.NotificationMessage3Fld;
      }

      set
      {
        this.NotificationMessage3Fld = value;
      }
    }
    #endregion

    public static BeldaZoData LoadFromXML(string sPath)
    {
      BeldaZoData obj = null;
      StreamReader sr = null;
      try
      {
        if (File.Exists(sPath))
        {
          sr = new StreamReader(sPath);
          XmlSerializer Xml_Serializer = new XmlSerializer(typeof(BeldaZoData));

          CultureInfo prevCI = System.Threading.Thread.CurrentThread.CurrentCulture;
          System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

          obj = (BeldaZoData)Xml_Serializer.Deserialize(sr);

          if (!string.IsNullOrWhiteSpace(obj.NotificationMessage1))
          {
            obj.NotificationMessage1 = obj.NotificationMessage1.Replace("\n", "\r\n");
          }
          if (!string.IsNullOrWhiteSpace(obj.NotificationMessage2))
          {
            obj.NotificationMessage2 = obj.NotificationMessage2.Replace("\n", "\r\n");
          }
          if (!string.IsNullOrWhiteSpace(obj.NotificationMessage3))
          {
            obj.NotificationMessage3 = obj.NotificationMessage3.Replace("\n", "\r\n");
          }

          System.Threading.Thread.CurrentThread.CurrentCulture = prevCI;

        }
        return obj;
      }
      catch (Exception)
      {
        obj = null;
      }
      finally
      {
        if (sr != null) sr.Close();
      }
      return obj;
    }

    public static BeldaZoData LoadFromXMLData(ref byte[] bytestream)
    {
      BeldaZoData obj = null;
      try
      {
        if (bytestream != null && bytestream.Length != 0)
        {
          string sBeldaZoXMLData = Zipper.UnzipStr(bytestream);
          if (!string.IsNullOrEmpty(sBeldaZoXMLData))
          {

            StringReader sr = new StringReader(sBeldaZoXMLData);

            obj = LoadFromXML(ref sr);

          }
        }
      }
      catch (Exception)
      {
        obj = null;
      }
      return obj;
    }

    static BeldaZoData LoadFromXML(ref StringReader stream)
    {
      BeldaZoData obj = null;
      try
      {
        if (stream != null)
        {

          XmlSerializer Xml_Serializer = new XmlSerializer(typeof(BeldaZoData));

          CultureInfo prevCI = System.Threading.Thread.CurrentThread.CurrentCulture;
          System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

          obj = (BeldaZoData)Xml_Serializer.Deserialize(stream);

          if (!string.IsNullOrWhiteSpace(obj.NotificationMessage1))
          {
            obj.NotificationMessage1 = obj.NotificationMessage1.Replace("\n", "\r\n");
          }
          if (!string.IsNullOrWhiteSpace(obj.NotificationMessage2))
          {
            obj.NotificationMessage2 = obj.NotificationMessage2.Replace("\n", "\r\n");
          }
          if (!string.IsNullOrWhiteSpace(obj.NotificationMessage3))
          {
            obj.NotificationMessage3 = obj.NotificationMessage3.Replace("\n", "\r\n");
          }
          System.Threading.Thread.CurrentThread.CurrentCulture = prevCI;

        }
        return obj;
      }
      catch (Exception)
      {
        obj = null;
      }
      finally
      {
        stream.Close();
      }
      return obj;
    }

    public static bool SaveToXML(ref BeldaZoData prj, string sPath)
    {
      bool bRetVal = false;
      try
      {
        string sDir = Path.GetDirectoryName(sPath);
        if (!Directory.Exists(sDir))
        {
          Directory.CreateDirectory(sDir);
        }

        StreamWriter sw = new StreamWriter(sPath);
        XmlSerializer Xml_Serializer = new XmlSerializer(typeof(BeldaZoData));

        CultureInfo prevCI = System.Threading.Thread.CurrentThread.CurrentCulture;
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

        Xml_Serializer.Serialize(sw, prj);

        System.Threading.Thread.CurrentThread.CurrentCulture = prevCI;

        sw.Close();
        bRetVal = true;
      }
      catch (Exception)
      {
        bRetVal = false;
      }
      return bRetVal;
    }

    public static bool SaveToXMLData(ref BeldaZoData prj, ref MemoryStream stream)
    {
      if (stream == null)
        return false;
      bool bRetVal = false;
      try
      {
        StringWriter stringWriter = new StringWriter();

        if (SaveToXML(ref prj, ref stringWriter))
        {
          stringWriter.Close();
          bRetVal = Zipper.ZipStr(stringWriter.ToString(), ref stream);
        }
      }
      catch (Exception)
      {
        bRetVal = false;
      }
      return bRetVal;
    }

    static bool SaveToXML(ref BeldaZoData prj, ref StringWriter stream)
    {
      bool bRetVal = false;
      try
      {
        XmlSerializer Xml_Serializer = new XmlSerializer(typeof(BeldaZoData));

        CultureInfo prevCI = System.Threading.Thread.CurrentThread.CurrentCulture;
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

        Xml_Serializer.Serialize(stream, prj);

        System.Threading.Thread.CurrentThread.CurrentCulture = prevCI;

        stream.Close();
        bRetVal = true;
      }
      catch (Exception)
      {
        bRetVal = false;
      }
      return bRetVal;
    }

  }
}
