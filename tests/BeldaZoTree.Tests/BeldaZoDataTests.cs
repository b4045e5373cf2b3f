using System;
using System.IO;
using BeldaZoTree;
using Xunit;

public class BeldaZoDataTests
{
    static BeldaZoData Sample()
    {
        BeldaZoData data = new BeldaZoData();
        Category cat = new Category();
        cat.CategoryID = 1;
        cat.Description.Add(new Descriptionitem(1, "Games"));
        Site site = new Site();
        site.SiteID = 1;
        site.Checked = true;
        site.Description.Add(new Descriptionitem(1, "games.example"));
        cat.Sites.Add(site);
        data.Blocked.Add(cat);
        data.NotificationMessage1 = "Blocked";
        return data;
    }

    [Fact]
    public void SavedToFileAndLoadedBack()
    {
        BeldaZoData data = Sample();
        string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
        try
        {
            Assert.True(BeldaZoData.SaveToXML(ref data, path));
            BeldaZoData back = BeldaZoData.LoadFromXML(path);
            Assert.Equal("games.example", back.BlockURL2);
            Assert.Equal("Blocked", back.NotificationMessage1);
        }
        finally
        {
            File.Delete(path);
        }
    }

    [Fact]
    public void SavedToZippedBlobAndLoadedBack()
    {
        BeldaZoData data = Sample();
        MemoryStream stream = new MemoryStream();
        Assert.True(BeldaZoData.SaveToXMLData(ref data, ref stream));
        byte[] blob = stream.ToArray();
        Assert.Equal(0x1f, blob[0]);
        BeldaZoData back = BeldaZoData.LoadFromXMLData(ref blob);
        Assert.Equal("games.example", back.BlockURL2);
    }

    [Fact]
    public void CheckSchedulerFollowsTheDay()
    {
        string today = DateTime.Now.DayOfWeek.ToString();
        string other = DateTime.Now.AddDays(1).DayOfWeek.ToString();
        BeldaZoData data = new BeldaZoData();
        data.Schedules.Add(new ScheduleItem(other, "0:00", "23:59"));
        Assert.False(data.CheckScheduler());

        // Today's item must hold whatever item follows it.
        data.Schedules.Insert(0, new ScheduleItem(today, "0:00", "23:59"));
        Assert.True(data.CheckScheduler());

        BeldaZoData weekdays = new BeldaZoData();
        weekdays.Schedules.Add(new ScheduleItem("WeekDays", "0:00", "23:59"));
        bool weekend = DateTime.Now.DayOfWeek == DayOfWeek.Saturday || DateTime.Now.DayOfWeek == DayOfWeek.Sunday;
        Assert.Equal(!weekend, weekdays.CheckScheduler());
    }

    [Fact]
    public void DefaultCategoryIsFoundByTheRequestedLanguage()
    {
        Category cat = new Category();
        cat.Description.Add(new Descriptionitem(2, "Spiele"));
        cat.Description.Add(new Descriptionitem(1, "Games"));
        Assert.True(cat.IsDefaultCategory(1));
        Assert.False(cat.IsDefaultCategory(2));
    }
}
