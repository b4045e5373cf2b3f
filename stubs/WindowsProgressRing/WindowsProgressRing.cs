// Stand-in for the WindowsProgressRing package (NMT.Wpf.Controls.WindowsProgressRing), which NuGet here does not serve.
// Login.xaml shows it as a busy indicator; this plain Control only lets the XAML compile (WPF cannot run here).
using System.Windows.Controls;

namespace NMT.Wpf.Controls
{
    public class WindowsProgressRing : Control
    {
    }
}
