// Stand-in for the WPF toolkit's chart controls (System.Windows.Controls.DataVisualization.Toolkit), which NuGet here
// does not serve. Only what the report XAML and code name: a Chart whose content is its Series, and a ColumnSeries
// that takes its points from a bound list. It draws nothing; it lets the report pages compile (WPF cannot run here).
using System.Collections;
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
        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(IEnumerable), typeof(ColumnSeries));

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public string IndependentValuePath { get; set; }

        public string DependentValuePath { get; set; }

        public object Title { get; set; }
    }
}
