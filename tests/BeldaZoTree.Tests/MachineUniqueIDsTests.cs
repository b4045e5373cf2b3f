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
}
