/*
 * Holds one settings record for the GUI. The ids start at -1 and the strings start empty until a
 * caller sets them. It also holds lock data that DataStreamFromLockData can turn into XML bytes.
 */
namespace BeldaZo.Common
{
    using BeldaZoTree;
    using System.IO;
    using System;

    public class SettingsForGUI
    {
        public int UserID = -1;
        public int SettingID = -1;
        public string FriendlyName = "";
        public string Description = "";
        public string XmlFileName = "";
        /// <summary>
        /// The constructor always creates this, so a fresh record serializes an empty BeldaZoData.
        /// </summary>
        public BeldaZoData lockData;

        public SettingsForGUI()
        {
            UserID = -1;
            SettingID = -1;
            FriendlyName = "";
            Description = "";
            XmlFileName = "";
            lockData = new BeldaZoData();
        }

        /// <summary>
        /// Returns the XML bytes of lockData, or null when saving fails or throws.
        /// </summary>
        public byte[] LockDataAsStream()
        {
            MemoryStream memStream = DataStreamFromLockData(lockData);
            if (memStream != null)
            {
                return memStream.ToArray();
            }

            return null;
        }

        public static MemoryStream DataStreamFromLockData(BeldaZoData lockdata)
        {
            MemoryStream msOutput = new MemoryStream();
            try
            {
                if (BeldaZoData.SaveToXMLData(ref lockdata, ref msOutput))
                {
                    // The stream is closed before it is returned, so callers can only use ToArray,
                    // which MemoryStream still allows after Close.
                    msOutput.Close();
                    return msOutput;
                }
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DataStreamFromLockData");
            }

            return null;
        }
    }
}
