using System.Windows;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// The keywords of one category, shown with ShowDialog by SimpleSettingsWindowViewModel.
    /// KeywordsDetailsViewModel takes the category and list from CommonSettings (CategoryId,
    /// WhichPopUp, SiteKeyList) and leaves the edited list there.
    /// </summary>
    public partial class KeywordsDetails : Window
    {
        public KeywordsDetails()
        {
            InitializeComponent();
        }
    }
}
