namespace BeldaZo.Model
{
    using System;

    [Serializable]
    public class SiteData
    {
        #region "Properties"

        /// <summary>
        /// Property used to get and set the Id of the page
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// Property used to get and set the Name of the page
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Property used to get and set the Check
        /// </summary>
        public string IsChecked { get; set; }
        /// <summary>
        /// Property used to get and set the Check of the page
        /// </summary>
        public bool IsCheckedToggle { get; set; }

        #endregion 

        #region "Constructor"

        /// <summary>
        /// Constructor initializes Id,Name and Check properties
        /// </summary>
        /// <param name="id"></param>
        /// <param name="nm"></param>
        /// <param name="chk"></param>
        public SiteData(int id, string nm,string chk)
        {
            ID = id;
            Name = nm;
            IsChecked = chk;
            if (IsChecked == "Yes")
            {
                IsCheckedToggle = true;
            }
            else
            {
                IsCheckedToggle = false;
            }
        }
        

        #endregion
    }
}
