namespace BeldaZo.ViewModel.Admin
{
    /// <summary>
    /// DataContext of SettingsMain. The page switches its tabs in code-behind, so it holds nothing.
    /// </summary>
    public class SettingsMainViewModel
    {
    }
}
