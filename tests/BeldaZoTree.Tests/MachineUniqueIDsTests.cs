using System;
using System.IO;
using BeldaZoTree;
using Xunit;

public class MachineUniqueIDsTests
{
    [Fact]
    public void NewIdentityIsSavedToTheIniFileAndLoadedBack()
    {
        string ini = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
            MachineUniqueIDs.BeldaZoSettingsCommonFolder, "BeldaZo.ini");
        string saved = File.Exists(ini) ? File.ReadAllText(ini) : null;
        try
        {
            MachineUniqueIDs created = new MachineUniqueIDs();
            created.CreateAsNew();
            Assert.Contains("IMLC=", File.ReadAllText(ini));

            MachineUniqueIDs loaded = new MachineUniqueIDs();
            Assert.True(loaded.LoadCFromRegistry());
            Assert.True(loaded.IsValid());
            Assert.Equal(created.ComputerID, loaded.ComputerID);
        }
        finally
        {
            if (saved == null) File.Delete(ini); else File.WriteAllText(ini, saved);
        }
    }

    [Fact]
    public void TheStoredUserLoadsWhileTheApiServerIsUnreachable()
    {
        string ini = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
            MachineUniqueIDs.BeldaZoSettingsCommonFolder, "BeldaZo.ini");
        string saved = File.Exists(ini) ? File.ReadAllText(ini) : null;
        string apiUrl = GlobalSettings.ApiURLSetting;
        try
        {
            new MachineUniqueIDs { UserID = 7, Email = "parent@example.com", Version = "H" }.SaveUIDToRegistry();
            GlobalSettings.ApiURLSetting = "http://127.0.0.1:1/";

            MachineUniqueIDs loaded = new MachineUniqueIDs();
            Assert.True(loaded.LoadUFromRegistry());
            Assert.Equal(7, loaded.UserID);
        }
        finally
        {
            GlobalSettings.ApiURLSetting = apiUrl;
            if (saved == null) File.Delete(ini); else File.WriteAllText(ini, saved);
        }
    }
}
