using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace BeldaZoTree
{
  [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
  [System.SerializableAttribute()]
  public class Descriptionitem
  {
    int nLanguageIDFld;

    string ItemTextFld;

    public Descriptionitem()
    {
      nLanguageIDFld = -1;
      ItemTextFld = "";
    }

    public Descriptionitem(int nLang, string sText)
    {
      nLanguageIDFld = nLang;
      ItemTextFld = sText;
    }

    [System.Xml.Serialization.XmlAttributeAttribute("LanguageID")]
    public int LanguageID
    {
      get
      {
        return this.nLanguageIDFld;
      }
      set
      {
        this.nLanguageIDFld = value;
      }
    }

    [System.Xml.Serialization.XmlText()]
    public string ItemText
    {
      get
      {
        return this.ItemTextFld;
      }
      set
      {
        this.ItemTextFld = value;
      }
    }
  }

  [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
  [System.SerializableAttribute()]
  public class Category
  {

    int nCatIDFld;

    bool bCheckedFld;

    List<Descriptionitem> descItemsFld = new List<Descriptionitem>();

    List<Site> sitesFld = new List<Site>();

    public Category()
    {
      nCatIDFld = -1;
      bCheckedFld = false;
    }

    public int GetNextSiteID()
    {
      int newId = 1;
      foreach (Site item in this.Sites)
      {
        if (newId <= item.SiteID)
        {
          newId = item.SiteID + 1;
        }
      }

      return newId;
    }

    //
    //to dected if the category is from default blocking
    //
    public bool IsDefaultCategory(int nLangID)
    {

      string sDescripionCat = "";

      foreach (var itm in descItemsFld)
      {
        if(nLangID == itm.LanguageID)
        {
          sDescripionCat = itm.ItemText;
        }
      }

      if (sDescripionCat == "")
        sDescripionCat = descItemsFld.Count > 0 ? descItemsFld[0].ItemText : "";
       
      if (!string.IsNullOrEmpty(sDescripionCat))
      {
        if (sDescripionCat == "Anonymizers Proxy" ||
              sDescripionCat == "Downloading" ||
              sDescripionCat == "Drugs" ||
              sDescripionCat == "Email" ||
              sDescripionCat == "Gambling" ||
              sDescripionCat == "Games" ||
              sDescripionCat == "Job Sites" ||
              sDescripionCat == "Search" ||
              sDescripionCat == "Shopping" ||
              sDescripionCat == "Social Networks" ||
              sDescripionCat == "Sports" ||
              sDescripionCat == "Streaming Video" ||

              sDescripionCat == "WhiteList" ||
              sDescripionCat == "Program EXE" ||
              sDescripionCat == "Program Titles" ||
              sDescripionCat == "Mobile App Title" ||
              sDescripionCat == "Android APK Name" ||
              sDescripionCat == "Keywords" ||

              sDescripionCat == "Live Cams" ||
              sDescripionCat == "Paid" ||
              sDescripionCat == "Pictures" ||
              sDescripionCat == "Stories" ||
              sDescripionCat == "Torrents and Share" ||
              sDescripionCat == "Video Sites" ||
              sDescripionCat == "VideoSites")
        {

          return true;
        }
      }


      return false;
    }

    public string GetText(int nLangID)
    {
      foreach (Descriptionitem itm in descItemsFld)
      {
        if (nLangID == itm.LanguageID)
        {
          return itm.ItemText;
        }
      }

      if (descItemsFld.Count > 0)
      {
        return descItemsFld[0].ItemText;
      }

      return "";
    }

    [System.Xml.Serialization.XmlAttributeAttribute("CategoryID")]
    public int CategoryID
    {
      get
      {
        return this.nCatIDFld;
      }
      set
      {
        this.nCatIDFld = value;
      }
    }

    public int GetIndexByLanguage(int nLanguageID)
    {
      for (int i = 0; i < this.descItemsFld.Count; i++)
      {
        if (descItemsFld[i].LanguageID == nLanguageID)
        {
          return i;
        }
      }

      return -1;
    }

    [System.Xml.Serialization.XmlElementAttribute("description")]
    public List<Descriptionitem> Description
    {
      get
      {
        return this.descItemsFld;
      }
      set
      {
        this.descItemsFld = value;
      }
    }

    public List<Site> Sites
    {
      get
      {
        return this.sitesFld;
      }

      set
      {
        this.sitesFld = value;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("Checked")]
    public bool Checked
    {
      get
      {
        return this.bCheckedFld;
      }
      set
      {
        this.bCheckedFld = value;
      }
    }
  }

  [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
  [System.SerializableAttribute()]
  public class Site
  {
    int nSiteIDFld;

    bool bCheckedFld;

    List<Descriptionitem> descItemsFld = new List<Descriptionitem>();
    public int GetIndexByLanguage(int nLanguageID)
    {
      for (int i = 0; i < this.descItemsFld.Count; i++)
      {
        if (descItemsFld[i].LanguageID == nLanguageID)
        {
          return i;
        }
      }

      return -1;
    }
    public Site()
    {
      nSiteIDFld = -1;
      bCheckedFld = false;
    }
    public string GetText(int nLangID)
    {
      foreach (Descriptionitem itm in descItemsFld)
      {
        if (nLangID == itm.LanguageID)
        {
          return itm.ItemText;
        }
      }

      if (descItemsFld.Count > 0)
      {
        return descItemsFld[0].ItemText;
      }

      return "";
    }

    [System.Xml.Serialization.XmlAttributeAttribute("SiteID")]
    public int SiteID
    {
      get
      {
        return this.nSiteIDFld;
      }
      set
      {
        this.nSiteIDFld = value;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("description")]
    public List<Descriptionitem> Description
    {
      get
      {
        return this.descItemsFld;
      }
      set
      {
        this.descItemsFld = value;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("Checked")]
    public bool Checked
    {
      get
      {
        return this.bCheckedFld;
      }
      set
      {
        this.bCheckedFld = value;
      }
    }
  }

  [System.SerializableAttribute()]
  public class ScheduleItem
  {
    int nIDFld;

    string DayFld;

    string StartFld;

    string StopFld;

    public ScheduleItem()
    {
      DayFld = "";
      StartFld = "";
      StopFld = "";
    }

    public ScheduleItem(string sday, string sstart, string sstop)
    {
      DayFld = sday;
      StartFld = sstart;
      StopFld = sstop;
    }

    [System.Xml.Serialization.XmlAttributeAttribute("ID")]
    public int ID
    {
      get
      {
        return this.nIDFld;
      }
      set
      {
        this.nIDFld = value;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("Day")]
    public string Day
    {
      set
      {
        this.DayFld = value;

      }

      get
      {
        return this.DayFld;


      }
    }

    [System.Xml.Serialization.XmlElementAttribute("Start")]
    public string Start
    {
      set
      {
        this.StartFld = value;

      }

      get
      {
        return this.StartFld;
      }
    }

    [System.Xml.Serialization.XmlElementAttribute("Stop")]
    public string Stop
    {
      get
      {
        return this.StopFld;
      }
      set
      {
        this.StopFld = value;
      }
    }
  }


}
