/*
 * Carries one device's fields, mostly as strings, plus an int row number, an int user ID and a
 * boolean flag, with no logic of its own.
 */
using System.Xml.Serialization;

namespace BeldaZo.Model
{
    public class Device
    {

        /// <summary>
        /// Unlike the other row models here, SINumber is an int rather than a string.
        /// </summary>
        public int SINumber { get; set; }

        public string ComputerIDField { get; set; }

        public string ComputerNameField { get; set; }

        public string CreatedOnField { get; set; }

        public string DeviceTypeField { get; set; }

        public string IDField { get; set; }

        public string IsActiveField { get; set; }

        public string PhotoField { get; set; }

        public string SettingsIDField { get; set; }

        public string SettingsNameField { get; set; }

        public int userID { get; set; }

        public bool DivCheck { get; set; }

    }
}
