using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;

namespace BelveNex.Controls
{
    /// <summary>A ring that fills clockwise from the top with Value (0-100) and shows the percentage in its middle.</summary>
    public class CircularProgress : UserControl
    {
        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register("Value", typeof(double), typeof(CircularProgress), new PropertyMetadata(0.0, OnValueChanged));

        private const double Thickness = 4;
        private readonly Path _arc = new Path();
        private readonly TextBlock _text = new TextBlock();

        public CircularProgress()
        {
            _arc.Stroke = Brushes.SteelBlue;
            _arc.StrokeThickness = Thickness;
            _text.HorizontalAlignment = HorizontalAlignment.Center;
            _text.VerticalAlignment = VerticalAlignment.Center;
            Grid grid = new Grid();
            grid.Children.Add(_arc);
            grid.Children.Add(_text);
            Content = grid;
            SizeChanged += delegate { Draw(); };
            Draw();
        }

        public double Value
        {
            get
            {
                return (double)GetValue(ValueProperty);
            }
            set
            {
                SetValue(ValueProperty, value);
            }
        }

        private static void OnValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CircularProgress)d).Draw();
        }

        private void Draw()
        {
            double percent = Math.Max(0, Math.Min(100, Value));
            _text.Text = string.Format("{0:0}%", percent);

            double radius = (Math.Min(ActualWidth, ActualHeight) - Thickness) / 2;
            if (radius <= 0)
            {
                _arc.Data = null;
                return;
            }
            Point centre = new Point(ActualWidth / 2, ActualHeight / 2);
            if (percent >= 100)
            {
                _arc.Data = new EllipseGeometry(centre, radius, radius);
                return;
            }
            double angle = percent / 100 * 2 * Math.PI;
            Point end = new Point(centre.X + radius * Math.Sin(angle), centre.Y - radius * Math.Cos(angle));
            PathFigure figure = new PathFigure();
            figure.StartPoint = new Point(centre.X, centre.Y - radius);
            figure.Segments.Add(new ArcSegment(end, new Size(radius, radius), 0, angle > Math.PI, SweepDirection.Clockwise, true));
            PathGeometry geometry = new PathGeometry();
            geometry.Figures.Add(figure);
            _arc.Data = geometry;
        }
    }
}
