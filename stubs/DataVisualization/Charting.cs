// Stand-in for the WPF Toolkit's System.Windows.Controls.DataVisualization.Charting: a Chart holds
// its series; a LineSeries draws its data points in the DataPointStyle. The drawing itself is left
// to the controls' templates.
using System.Collections.ObjectModel;

namespace System.Windows.Controls.DataVisualization.Charting
{
    /// <summary>A series shown in a chart.</summary>
    public interface ISeries
    {
    }

    public class Chart : Control
    {
        private readonly Collection<ISeries> _series = new ObservableCollection<ISeries>();

        /// <summary>The series the chart shows, in order.</summary>
        public Collection<ISeries> Series => _series;
    }

    public abstract class Series : Control, ISeries
    {
    }

    public abstract class DataPointSeries : Series
    {
        public static readonly DependencyProperty DataPointStyleProperty =
            DependencyProperty.Register(nameof(DataPointStyle), typeof(Style), typeof(DataPointSeries), new PropertyMetadata(null));

        /// <summary>The style of each data point the series draws.</summary>
        public Style DataPointStyle
        {
            get => (Style)GetValue(DataPointStyleProperty);
            set => SetValue(DataPointStyleProperty, value);
        }
    }

    public class LineSeries : DataPointSeries
    {
    }

    /// <summary>One point of a series; its Background is the colour it is drawn in.</summary>
    public class DataPoint : Control
    {
    }
}
