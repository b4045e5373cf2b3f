/*
 * Bundles a BeldaZoData value with a user ID and setting ID, both starting at -1, plus texts
 * starting empty.
 */
using BeldaZoTree;

namespace BeldaZo.Model
{
    public class SettingsForGUI
    {
        public BeldaZoData lockData;

        public int UserID = -1;

        public int SettingID = -1;

        public string FriendlyName = "";

        public string Description = "";
    }
}
