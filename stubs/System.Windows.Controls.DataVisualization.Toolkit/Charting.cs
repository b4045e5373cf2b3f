// Stand-in for the WPF toolkit's chart controls (System.Windows.Controls.DataVisualization.Toolkit), which NuGet here
// does not serve. Only what the report XAML and code name: a Chart whose content is its Series, and a ColumnSeries.
// It draws nothing; it lets the report pages compile (WPF cannot run here).
using System.Collections.ObjectModel;
using System.Windows.Controls;
using System.Windows.Markup;

namespace System.Windows.Controls.DataVisualization.Charting
{
    public interface ISeries
    {
    }

    [ContentProperty("Series")]
    public class Chart : Control
    {
        private readonly Collection<ISeries> series = new Collection<ISeries>();

        public Collection<ISeries> Series
        {
            get { return series; }
        }
    }

    public class ColumnSeries : Control, ISeries
    {
    }
}
