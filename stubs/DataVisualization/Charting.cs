// Stand-in for the WPF Toolkit's charting controls (assembly System.Windows.Controls.DataVisualization.Toolkit), which
// NuGet does not serve: the chart, its date and number axes and the line series, with the members 002's XAML and code
// set (ChartPerformance, the statistics window). They hold their settings and draw nothing: the chart shows no lines.
using System.Collections;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Windows.Markup;

namespace System.Windows.Controls.DataVisualization.Charting
{
    /// <summary>Which direction an axis runs.</summary>
    public enum AxisOrientation { None, X, Y }

    /// <summary>Where an axis is placed beside the plot.</summary>
    public enum AxisLocation { Auto, Left, Top, Right, Bottom }

    /// <summary>The step between the labels of a date axis.</summary>
    public enum DateTimeIntervalType { Auto, Milliseconds, Seconds, Minutes, Hours, Days, Weeks, Months, Years }

    /// <summary>
    /// A chart: its axes and its series. The series and axes are the chart's logical children, so a series' binding
    /// (ItemsSource="{Binding Path=.}") reads the chart's DataContext.
    /// </summary>
    [ContentProperty("Series")]
    public class Chart : Control
    {
        private Collection<Axis> m_Axes;
        private Collection<LineSeries> m_Series;

        public Chart()
        {
            Axes = new ObservableCollection<Axis>();
            Series = new ObservableCollection<LineSeries>();
        }

        public Collection<Axis> Axes
        {
            get { return m_Axes; }
            set { m_Axes = Replace(m_Axes, value); }
        }

        public Collection<LineSeries> Series
        {
            get { return m_Series; }
            set { m_Series = Replace(m_Series, value); }
        }

        // Moves the logical children from the old collection to the new one and follows the new one's changes.
        private T Replace<T>(T oldItems, T newItems) where T : IList
        {
            if (oldItems != null)
            {
                var observed = oldItems as INotifyCollectionChanged;
                if (observed != null) observed.CollectionChanged -= Children_Changed;
                foreach (var child in oldItems) RemoveLogicalChild(child);
            }
            if (newItems != null)
            {
                foreach (var child in newItems) AddLogicalChild(child);
                var observed = newItems as INotifyCollectionChanged;
                if (observed != null) observed.CollectionChanged += Children_Changed;
            }
            return newItems;
        }

        public static readonly DependencyProperty LegendTitleProperty =
            DependencyProperty.Register("LegendTitle", typeof(object), typeof(Chart));

        public object LegendTitle
        {
            get { return GetValue(LegendTitleProperty); }
            set { SetValue(LegendTitleProperty, value); }
        }

        public static readonly DependencyProperty TitleProperty =
            DependencyProperty.Register("Title", typeof(object), typeof(Chart));

        public object Title
        {
            get { return GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        private void Children_Changed(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.OldItems != null) foreach (var child in e.OldItems) RemoveLogicalChild(child);
            if (e.NewItems != null) foreach (var child in e.NewItems) AddLogicalChild(child);
        }

        protected override IEnumerator LogicalChildren
        {
            get
            {
                var all = new ArrayList();
                if (Axes != null) all.AddRange(Axes);
                if (Series != null) all.AddRange(Series);
                return all.GetEnumerator();
            }
        }
    }

    /// <summary>What the axes have in common: direction, place and caption.</summary>
    public abstract class Axis : FrameworkElement
    {
        public static readonly DependencyProperty OrientationProperty =
            DependencyProperty.Register("Orientation", typeof(AxisOrientation), typeof(Axis), new PropertyMetadata(AxisOrientation.None));

        public AxisOrientation Orientation
        {
            get { return (AxisOrientation)GetValue(OrientationProperty); }
            set { SetValue(OrientationProperty, value); }
        }

        public static readonly DependencyProperty LocationProperty =
            DependencyProperty.Register("Location", typeof(AxisLocation), typeof(Axis), new PropertyMetadata(AxisLocation.Auto));

        public AxisLocation Location
        {
            get { return (AxisLocation)GetValue(LocationProperty); }
            set { SetValue(LocationProperty, value); }
        }

        public static readonly DependencyProperty TitleProperty =
            DependencyProperty.Register("Title", typeof(object), typeof(Axis));

        public object Title
        {
            get { return GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }
    }

    /// <summary>A date axis; Minimum and Maximum bound the shown range, Nothing (null) means unbounded.</summary>
    public class DateTimeAxis : Axis
    {
        public static readonly DependencyProperty MinimumProperty =
            DependencyProperty.Register("Minimum", typeof(DateTime?), typeof(DateTimeAxis));

        public DateTime? Minimum
        {
            get { return (DateTime?)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }

        public static readonly DependencyProperty MaximumProperty =
            DependencyProperty.Register("Maximum", typeof(DateTime?), typeof(DateTimeAxis));

        public DateTime? Maximum
        {
            get { return (DateTime?)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
        }

        public static readonly DependencyProperty IntervalTypeProperty =
            DependencyProperty.Register("IntervalType", typeof(DateTimeIntervalType), typeof(DateTimeAxis), new PropertyMetadata(DateTimeIntervalType.Auto));

        public DateTimeIntervalType IntervalType
        {
            get { return (DateTimeIntervalType)GetValue(IntervalTypeProperty); }
            set { SetValue(IntervalTypeProperty, value); }
        }
    }

    /// <summary>A number axis; Minimum and Maximum bound the shown range, null means unbounded.</summary>
    public class LinearAxis : Axis
    {
        public static readonly DependencyProperty MinimumProperty =
            DependencyProperty.Register("Minimum", typeof(double?), typeof(LinearAxis));

        public double? Minimum
        {
            get { return (double?)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }

        public static readonly DependencyProperty MaximumProperty =
            DependencyProperty.Register("Maximum", typeof(double?), typeof(LinearAxis));

        public double? Maximum
        {
            get { return (double?)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
        }
    }

    /// <summary>A line: the items it plots and the paths of each item's X (independent) and Y (dependent) value.</summary>
    public class LineSeries : FrameworkElement
    {
        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(IEnumerable), typeof(LineSeries));

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public static readonly DependencyProperty TitleProperty =
            DependencyProperty.Register("Title", typeof(object), typeof(LineSeries));

        public object Title
        {
            get { return GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        public string DependentValuePath { get; set; }

        public string IndependentValuePath { get; set; }
    }
}
