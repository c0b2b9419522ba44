/*
 * A WPF control that plots each trace as coloured polylines on a clipped canvas, with a vertical
 * cursor line and an optional button that raises MaximizeButtonClicked. Every change to the
 * traces, the frame range or the canvas size calls Redraw. Redraw clears the canvas, finds one
 * vertical scale from the finite samples of all traces, and rebuilds the lines, the name and scale
 * labels and the cursor. XOf maps a frame number onto the canvas width. Redraw and
 * SetHorizontalCursorValue both use it, so lines and cursor share one horizontal scale.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;

namespace GraphPage
{
    /// <summary>
    /// Draws traces over a frame range, one sample per frame from the range's first frame. The
    /// vertical scale spans all finite values of all traces; NaN samples leave gaps.
    /// </summary>
    public class GraphPage2D : UserControl
    {
        public delegate void MaximizeButtonClickedHandler(object sender);
        /// <summary>
        /// Raised with this control as sender when the maximize button is clicked. A click with no
        /// handler attached does nothing.
        /// </summary>
        public event MaximizeButtonClickedHandler MaximizeButtonClicked;

        private readonly Canvas m_Plot = new Canvas { ClipToBounds = true };
        private readonly Button m_MaxButton = new Button { Content = "[ ]", Visibility = Visibility.Collapsed,
            HorizontalAlignment = HorizontalAlignment.Right, VerticalAlignment = VerticalAlignment.Top };
        private readonly Line m_Cursor = new Line { Stroke = Brushes.Black, StrokeThickness = 1 };
        /// <summary>
        /// Each tuple holds the name, the colour and the very array passed in. The array is not
        /// copied, so element changes show up only at the next Redraw.
        /// </summary>
        private readonly List<Tuple<string, Color, double[]>> m_Traces = new List<Tuple<string, Color, double[]>>();
        /// <summary>
        /// The frame range m_First..m_Last spans the full canvas width. A NaN cursor value keeps
        /// the cursor collapsed.
        /// </summary>
        private double m_First = 0.0, m_Last = 1.0, m_CursorValue = double.NaN;

        // Unsized hosts (a Viewport2DVisual3D texture) get a square page; bindings override this.
        public GraphPage2D()
        {
            Width = Height = 400.0;
            Grid g = new Grid();
            g.Children.Add(m_Plot);
            g.Children.Add(m_MaxButton);
            Content = g;
            m_MaxButton.Click += (s, e) => { if (MaximizeButtonClicked != null) MaximizeButtonClicked(this); };
            // Positions depend on ActualWidth and ActualHeight, which are 0 before layout, so the
            // plot is rebuilt whenever the canvas is resized.
            m_Plot.SizeChanged += (s, e) => Redraw();
        }

        public void ShowMaximizeButton() { m_MaxButton.Visibility = Visibility.Visible; }

        /// <summary>
        /// Because of ref, the stored array is the one the caller's variable held at call time.
        /// Reassigning that variable later does not change the trace.
        /// </summary>
        public void AddTrace(string name, Color colour, ref double[] values)
        {
            m_Traces.Add(Tuple.Create(name, colour, values));
            Redraw();
        }

        public void RemoveAllTraces()
        {
            m_Traces.Clear();
            Redraw();
        }

        public void SetHorizontalRange(double first, double last)
        {
            m_First = first;
            // A span of zero or less would make XOf divide by zero or flip the plot. For example,
            // (10, 10) becomes 10..11.
            m_Last = last > first ? last : first + 1.0;
            Redraw();
        }

        public void SetHorizontalCursorValue(double value)
        {
            m_CursorValue = value;
            m_Cursor.Visibility = double.IsNaN(value) ? Visibility.Collapsed : Visibility.Visible;
            if (double.IsNaN(value)) return;
            m_Cursor.X1 = m_Cursor.X2 = XOf(value);
            // Y1 stays 0, so the cursor spans the full current height.
            m_Cursor.Y2 = m_Plot.ActualHeight;
        }

        /// <summary>
        /// Example: range 0..100 on a width of 400 puts frame 25 at x = 100. Frames outside the
        /// range land off the canvas and are clipped.
        /// </summary>
        private double XOf(double frame) { return m_Plot.ActualWidth * (frame - m_First) / (m_Last - m_First); }

        private void Redraw()
        {
            m_Plot.Children.Clear();
            // The scale covers every finite sample of every trace, so all traces share one
            // vertical axis.
            double min = double.PositiveInfinity, max = double.NegativeInfinity;
            foreach (var t in m_Traces)
                foreach (double d in t.Item3)
                    if (!double.IsNaN(d) && !double.IsInfinity(d)) { min = Math.Min(min, d); max = Math.Max(max, d); }
            // No finite samples at all leaves min above max, so the axis falls back to -1..1.
            if (min > max) { min = -1.0; max = 1.0; }
            // A flat series would divide by zero below. For example, all values 5 gives an axis of
            // 4..6.
            if (min == max) { min -= 1.0; max += 1.0; }
            double h = m_Plot.ActualHeight;
            // A 14-pixel margin at the top and bottom leaves room for the max and min labels.
            double top = 14.0, bottom = h - 14.0;
            for (int i = 0; i < m_Traces.Count; i++)
            {
                var t = m_Traces[i];
                Brush brush = new SolidColorBrush(t.Item2);
                Polyline line = null;
                for (int n = 0; n < t.Item3.Length; n++)
                {
                    double d = t.Item3[n];
                    // A NaN or infinite sample ends the current polyline, and the next finite
                    // sample starts a new one, which leaves a gap.
                    if (double.IsNaN(d) || double.IsInfinity(d)) { line = null; continue; }
                    if (line == null) { line = new Polyline { Stroke = brush, StrokeThickness = 1.5 }; m_Plot.Children.Add(line); }
                    // Sample n sits at frame m_First + n. For example, with min 0, max 10 and a
                    // height of 428, top is 14 and bottom is 414, so d = 5 plots at 414 - 400 *
                    // 0.5 = 214.
                    line.Points.Add(new Point(XOf(m_First + n), bottom - (bottom - top) * (d - min) / (max - min)));
                }
                // Trace names stack 14 pixels apart, starting just below the max label.
                AddText(t.Item1, brush, 4.0, top + 14.0 * i);
            }
            AddText(max.ToString("G4"), Brushes.Black, 4.0, 0.0);
            AddText(min.ToString("G4"), Brushes.Black, 4.0, bottom);
            // Children.Clear removed the cursor, so it is added back last (drawn on top).
            // SetHorizontalCursorValue then repositions it for the new size.
            m_Plot.Children.Add(m_Cursor);
            SetHorizontalCursorValue(m_CursorValue);
        }

        private void AddText(string text, Brush brush, double left, double top)
        {
            TextBlock tb = new TextBlock { Text = text, Foreground = brush, FontSize = 11.0 };
            Canvas.SetLeft(tb, left);
            Canvas.SetTop(tb, top);
            m_Plot.Children.Add(tb);
        }
    }
}
