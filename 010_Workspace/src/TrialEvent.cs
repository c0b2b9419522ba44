/*
 * Holds trial events and draws them on a timeline. TrialEvent records an event's time, type and
 * whether it came from the data provider. MyNumberBar draws integer labels for the minimum, the
 * maximum and each tick, skipping tick labels that would overlap. MyTickBar keeps one static list
 * of events shared by all its instances, filled through AddEvent and emptied through ClearEvents.
 * Its OnRender draws three tinted bands, tick lines and a yellow symbol for each event inside the
 * visible range, with the row chosen by the event's side and the symbol by its kind.
 */
using System;
using System.Collections.Generic;
using System.Windows.Media.Media3D;
using DataProviderLib;
using Primitive3DSurfaces;
using VSKLibrary;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Windows.Controls;
using System.Globalization;
using System.Linq;

namespace Workspace
{ 
    // A simple class to hold either an event that was permanently added to the data provider (e.g. one loaded from game or C3D file),
    // or an event that was manually added by a user, which may be temporary or permanent.
    public class TrialEvent
    {
        /// <summary>
        /// Events built from a time and type are not permanent, so ClearEvents(false) removes them.
        /// </summary>
        public TrialEvent(float time, EEventTypes type) { m_Time = time;  m_Type = type; m_bPermanent = false; }
        /// <summary>
        /// Copies the time and type of the data provider's event at index; such events are
        /// permanent and survive ClearEvents(false).
        /// </summary>
        public TrialEvent(int index, DataProviderLib.DataProvider dp) { m_Time = dp.GetEventTime(index); m_Type = dp.GetEventType(index); m_bPermanent = true; }

        private float               m_Time;
        public float Time { get { return m_Time; } }
        
        private EEventTypes         m_Type;
        public EEventTypes          EventType { get { return m_Type; } }

        private bool                m_bPermanent;
        public bool                 Permanent { get { return m_bPermanent; } }
    }

    // Overriden class just to override the drawing ... so inelegant...
    public class MyNumberBar : TickBar
    {
        protected override void OnRender(System.Windows.Media.DrawingContext dc)
        {
            // The minimum label is centred on the left edge and the maximum label on the right
            // edge, both drawn before any tick label. Values are truncated to int, and the en-us
            // culture fixes their formatting.
            FormattedText f = new FormattedText(((int)this.Minimum).ToString(), CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 10.0, System.Windows.Media.Brushes.White);
            dc.DrawText(f, new Point(-f.Width / 2, 0));
            // lastTextEnd is the right edge of the last label drawn, and nextTextStart is where
            // the maximum label begins.
            double lastTextEnd = f.Width/2;
            f = new FormattedText(((int)this.Maximum).ToString(), CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 10.0, System.Windows.Media.Brushes.White);
            dc.DrawText(f, new Point(this.ActualWidth - f.Width / 2, 0));
            double nextTextStart = (this.ActualWidth - f.Width / 2);
            foreach (double d in this.Ticks)
            {
                f = new FormattedText(((int)d).ToString(), CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface("Verdana"), 10.0, System.Windows.Media.Brushes.White);
                // The tick value is mapped linearly onto the width. For example, a width of 400, a
                // range of 0..200 and a tick at 50 give p = 100.
                double p = this.ActualWidth * (d - this.Minimum) / (this.Maximum - this.Minimum);
                // A label is drawn only if it clears the previous label on the left, and if p plus
                // a full label width stays before the maximum label, leaving at least half a label
                // of gap on the right.
                if(p - f.Width/2 > lastTextEnd && p + f.Width < nextTextStart)
                {
                    dc.DrawText(f, new Point(p - f.Width / 2, 0));
                    lastTextEnd = p + f.Width/2;
                }
            }
        }
    }

    // Overriden class just to override the drawing ... so inelegant...
    public class MyTickBar : TickBar
    {
        // Static function to allow cleareing of events other than those read in from the data provider.
        static public void ClearEvents(bool bClearPermanetEvents) 
        {
            // Passing true removes every event, including those read from the data provider.
            if (bClearPermanetEvents)
            { 
                s_Events.Clear();
                return;
            }
            // Walks backwards so that RemoveAt does not shift the indices still to be visited.
            for (int t = s_Events.Count - 1; t >= 0; t--)
            { if (!s_Events[t].Permanent) s_Events.RemoveAt(t); }
        }

        // Static function to allow an event to be added manually by the user.
        static public void AddEvent(float t, EEventTypes type) { s_Events.Add(new TrialEvent(t, type)); }

        static public void AddEvent(int index, DataProviderLib.DataProvider dp) { s_Events.Add(new TrialEvent(index, dp)); }

        protected override void OnMouseLeftButtonUp(System.Windows.Input.MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
        }

        // We create a little graphics here, indicating event position at the correct time.
        protected override void OnRender(DrawingContext dc)
        {
            // Backing.

            VisualEdgeMode = EdgeMode.Aliased;
            // Splits the bar into three equal horizontal bands, which are the three event rows
            // used below.
            Rect rect1 = new Rect(0.0, 0.0, ActualWidth, ActualHeight / 3);
            Rect rect2 = new Rect(0.0, ActualHeight / 3, ActualWidth, ActualHeight / 3);
            Rect rect3 = new Rect(0.0, 2 * ActualHeight / 3, ActualWidth, ActualHeight / 3);

            // Red, green and blue at half opacity, one for each band from top to bottom.
            Color col1 = Color.FromArgb(128, 128,   0,   0);
            Color col2 = Color.FromArgb(128,   0, 128,   0);
            Color col3 = Color.FromArgb(128,   0,   0, 128);

            dc.DrawRectangle(new SolidColorBrush(col1), null, rect1);
            dc.DrawRectangle(new SolidColorBrush(col2), null, rect2);
            dc.DrawRectangle(new SolidColorBrush(col3), null, rect3);

            // Tick marks...
            Pen p = new Pen(System.Windows.Media.Brushes.White, 1);
            // Draws lines at both ends of the bar, then one line for each tick, mapped from
            // Minimum..Maximum onto 0..ActualWidth.
            dc.DrawLine(p, new Point(0.0, 0.0), new Point(0.0, ActualHeight));
            dc.DrawLine(p, new Point(ActualWidth, 0.0), new Point(ActualWidth, ActualHeight));
            foreach (double d in this.Ticks)
            {
                double x = ActualWidth * (d - Minimum) / (Maximum - Minimum);
                dc.DrawLine(p, new Point(x, 0.0), new Point(x, ActualHeight));
            }

            // Events...
            foreach (TrialEvent te in s_Events)
            {
                // Converts the event time to a frame number counted from 1; at 100 frames per
                // second, an event at 0.5 gives 51. Events outside Minimum..Maximum are not drawn.
                double x = 1 + te.Time * s_VideoFrameRate;
                if (x >= Minimum && x <= Maximum)
                {
                    x = ActualWidth * (x - Minimum) / (Maximum - Minimum);
                    // Truncated to whole pixels. With a range of 1..101 over 500 pixels, frame 51
                    // lands at x = 250.
                    x = (int)(x);
                    // Both values stay -1 for any event type the switch does not list, and the
                    // check below then skips that event.
                    double yPosition = -1;
                    int symbolType = -1;
                    // The event's side picks the row (top, middle or bottom), and its kind picks
                    // the symbol: 0 for strike, 1 for off, 2 for general and 3 for custom.
                    switch (te.EventType)
                    {
                        // Current convention is to use first two rows for each foot from top to bottom, 
                        // and the third row for general events.

                        case EEventTypes.LeftFootStrike: yPosition = 0; symbolType = 0; break;
                        case EEventTypes.LeftFootOff: yPosition = 0; symbolType = 1; break;
                        case EEventTypes.LeftGeneral: yPosition = 0; symbolType = 2; break;
                        case EEventTypes.LeftCustom: yPosition = 0; symbolType = 3; break;

                        case EEventTypes.RightFootStrike: yPosition = ActualHeight / 3; symbolType = 0; break;
                        case EEventTypes.RightFootOff: yPosition = ActualHeight / 3; symbolType = 1; break;
                        case EEventTypes.RightGeneral: yPosition = ActualHeight / 3; symbolType = 2; break;
                        case EEventTypes.RightCustom: yPosition = ActualHeight / 3; symbolType = 3; break;

                        case EEventTypes.GeneralFootStrike: yPosition = 2 * ActualHeight / 3; symbolType = 0; break;
                        case EEventTypes.GeneralFootOff: yPosition = 2 * ActualHeight / 3; symbolType = 1; break;
                        case EEventTypes.GeneralGeneral: yPosition = 2 * ActualHeight / 3; symbolType = 2; break;
                        case EEventTypes.GeneralCustom: yPosition = 2 * ActualHeight / 3; symbolType = 3; break;
                            // For C3D events of any other context.
                        case EEventTypes.None: yPosition = 0; symbolType = 3; break;
                    }
                    if (yPosition >= 0 && symbolType >= 0)
                    {
                        PolyLineSegment pls = new PolyLineSegment();
                        double[,] s = null;
                        switch (symbolType)
                        {
                            case 0: s = s_FootContactSymbol; break;
                            case 1: s = s_FootOffSymbol; break;
                            case 2: s = s_GeneralSymbol; break;
                            case 3: s = s_CustomEventSymbol; break;
                        }
                        // Symbol coordinates are offsets from the event's pixel column and the top
                        // of its row, so each symbol hangs at most 8 pixels down from the row's
                        // top edge.
                        for (int i = 0; i < s.GetLength(0); i++) pls.Points.Add(new Point(x + s[i, 0], yPosition + s[i, 1]));
                        PathFigure pf   = new PathFigure();
                        pf.Segments.Add(pls);
                        // The figure starts at the event point itself, and the yellow fill closes
                        // the outline back to it.
                        pf.StartPoint   = new Point(x, yPosition);
                        PathGeometry pg = new PathGeometry();
                        pg.Figures.Add(pf);
                        dc.DrawGeometry(Brushes.Yellow, null, pg);
                    }
                }
            }
        }

        /// <summary>
        /// Frames per second used to turn event times into frame numbers; it is shared by every
        /// bar.
        /// </summary>
        public static double s_VideoFrameRate = 100;
        /// <summary>
        /// Shared by every MyTickBar. Adding or clearing events does not redraw a bar by itself.
        /// </summary>
        private static List<TrialEvent> s_Events        = new List<TrialEvent>();
        
        /// <summary>
        /// Outlines are (dx, dy) pixel offsets within 4 pixels on either side and 8 pixels down;
        /// the foot strike symbol is a diamond.
        /// </summary>
        private static double[,] s_FootContactSymbol    = new double[,] { { 0.0, 0.0 }, { 4.0, 4.0 }, { 0.0, 8.0 },        {-4.0, 4.0 }, { 0.0, 0.0 } };
        private static double[,] s_FootOffSymbol        = new double[,] { { 0.0, 0.0 }, { 3.0, 3.0 }, { 1.0, 3.0 }, { 1.0, 7.0 }, { 4.0,  7.0 },
                                                                          { 4.0, 8.0 }, {-4.0, 8.0 }, {-4.0, 7.0 },{-1.0, 7.0 },{-1.0, 3.0 },{-3.0, 3.0 }, { 0.0, 0.0 } };
        /// <summary>
        /// The general symbol is a 4 by 8 pixel rectangle.
        /// </summary>
        private static double[,] s_GeneralSymbol        = new double[,] { { 0.0, 0.0 }, { 2.0, 0.0 }, { 2.0, 8.0 },       {-2.0, 8.0 }, {-2.0, 0.0 }, { 0.0, 0.0 } };
        /// <summary>
        /// The first point is (-4, 8), so the segment from the figure's start point at (0, 0) to it
        /// forms one outer side of the shape.
        /// </summary>
        private static double[,] s_CustomEventSymbol    = new double[,] {                 {-4.0, 8.0 }, { 0.0, 0.0 }, { 4.0, 8.0 }, { 2.0, 8.0 }, { 0.0, 2.0 }, {-2.0, 8.0 }, {-4.0, 8.0 } };
    }
}
