/*
 * Displays a loaded trial as an interactive 3D scene. The scene holds a floor, a walkway, four
 * walls, force plates, cameras and subjects with markers. A graph panel stands in the scene as a
 * textured quad. InitializeData takes a data provider, builds the scene objects under m_V3D, sizes
 * the room from the camera and data bounding boxes, sets up the time slider and its events, and
 * shows the first frame. Each slider change, whether from the keys, the playback timer or the
 * user, goes through SetTime, which moves subjects and force plates to that frame and re-places
 * the graph, camera and screen labels. Mouse handlers hit-test the viewport to orbit, pan or zoom
 * the camera, to drag or scale the graph, and to raise LabelClicked; the camera is held as
 * longitude, latitude, distance and focal point and rebuilt by SetCameraPosition.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using System.Windows.Controls;
using System.Xml;
using System.Windows.Markup;
using System.Xml.Linq;
using Primitive3DSurfaces;
using System.IO;
using System.Windows.Threading;
using System.Security;
using VSKLibrary;
using System.Windows.Resources;
using DataProviderLib;
using GraphPage;

namespace Workspace
{
    /// <summary>
    /// Interaction logic for Workspace3D.xaml
    /// </summary>
    public partial class Workspace3D : UserControl
    {
        /// <summary>
        /// Raised from TBSlider_ValueChanged with the new frame number before SetTime runs, so a
        /// handler that calls GetCurrentFrameNumber still gets the previous frame.
        /// </summary>
        public delegate void NewFrameHandler(object sender, int NewFrameNumber);
        public event NewFrameHandler NewFrame;

        /// <summary>
        /// Raised with a label's text on a single click of a marker or value text block, or on a
        /// left press over a named primitive in the viewport.
        /// </summary>
        public delegate void LabelClickedHandler(object sender, string LabelText);
        public event LabelClickedHandler LabelClicked;

        /// <summary>
        /// Raised from OnPreviewKeyDown when F5 goes down; the key is not marked handled, so it
        /// keeps routing.
        /// </summary>
        public delegate void F5PressedHandler(object sender);
        public event F5PressedHandler F5Pressed;

        /// <summary>
        /// Raised by the show-graph check box only once a data provider has been set.
        /// </summary>
        public delegate void ShowGraphChangedHandler(object sender);
        public event ShowGraphChangedHandler ShowGraphChanged;

        public delegate void MarkerRenamedHandler(object sender, string OldName, string NewName);
        public event MarkerRenamedHandler MarkerRenamed;

        // Constants
        private const double m_DefaultFloorSize = 10000.0;
        /// <summary>
        /// Side length of the square walkway before any trial is loaded; InitializeData resizes it
        /// to the data bounding box.
        /// </summary>
        private const double m_DefaultWalkwaySize = 2000.0;
        /// <summary>
        /// Gap in pixels between the projected hover point and the hover label.
        /// </summary>
        private const double m_TextBlockMargin = 15.0;

        public int Counter;

        // Objects in the Scene
        private TexturedRectangle m_Floor;
        private TexturedRectangle m_Walkway;

        // My objects
        private DataProviderLib.DataProvider m_DP;
        /// <summary>
        /// Box around all markers and force plate corners, padded by 100 in X and Y. It stays null
        /// until InitializeData runs, and SetGraphPosition does nothing until then.
        /// </summary>
        private DataProviderLib.BoundingBox m_BB;
        /// <summary>
        /// Six values, three minimums then three maximums in X, Y, Z order, as the validity check
        /// in InitializeData compares [0..2] with [3..5]; only the X and Y entries size the room.
        /// </summary>
        private double[] m_CamBB;

        // Points in Time
        private int m_FirstFrame;
        /// <summary>
        /// First and last frame of the trial; they set the slider range and the length of constant
        /// graph traces.
        /// </summary>
        private int m_LastFrame;
        private int m_CurrentFrame;

        // Page3D and Canvas
        private GraphPage2D m_GraphPage;
        /// <summary>
        /// Full-window twin of m_GraphPage shown on MyGraphCanvas; every trace, range and cursor
        /// change is applied to both pages.
        /// </summary>
        private GraphPage2D m_FullScreenGraphPage;

        // 3D Controls
        private ModelVisual3D m_V3D; 
        /// <summary>
        /// Filled by HTResult with the position, text and primitive of the last named object under
        /// the mouse.
        /// </summary>
        private Point3D m_HitPoint;
        private Base3D m_HitGeo;
        /// <summary>
        /// Created in Initialize as children of m_V3D, so the first Children.Clear in
        /// InitializeData or LoadSubject removes them again.
        /// </summary>
        private Cylinder m_Pointer;
        private TextRect m_Text;

        /////////////////////////
        // My Member Variables //
        /////////////////////////

        // Graph - visibility, rotation, scale, offset
        public bool m_bShowGraph = true;
        public bool m_bMouseCaptured = false;
        public bool m_bGraphCaptured = false;
        public bool m_bMouseOverGraph = false;
        /// <summary>
        /// Progress, from 0 to 1, of the graph's rise animation; 0 gives the quad zero height.
        /// </summary>
        private double m_HeightFraction = 0.0;
        /// <summary>
        /// Size factor on the graph quad, kept between 0.1 and 5 by right-dragging it.
        /// </summary>
        public double m_GraphScale = 1.0;
        /// <summary>
        /// Shift of the graph along the walking axis; a horizontal left-drag changes it by 10 units
        /// per pixel.
        /// </summary>
        public double m_GraphOffset = 0.0;

        // Camera - position, rotation
        public double Longitude = 0.0;
        /// <summary>
        /// Elevation of the camera in radians; the default π/18 is 10 degrees above horizontal.
        /// </summary>
        public double Latitude = Math.PI / 18.0;
        public double Distance = 10000.0;
        /// <summary>
        /// Offset added to the subjects' average position to give the point the camera looks at; it
        /// is changed by panning.
        /// </summary>
        public Point3D FocalPoint = new Point3D(0, 0, 0);
        /// <summary>
        /// Last mouse position; each move computes deltas from it and then replaces it, so the
        /// deltas stay incremental.
        /// </summary>
        public Point ButtonDownPos; 


        // Play timer - start, stop, skip
        private DispatcherTimer timer = new DispatcherTimer();

        private List<Subject> m_Subjects = new List<Subject>();

        // Timer and slide bar position
        private DispatcherTimer m_Timer = new DispatcherTimer();

        /// <summary>
        /// Empty until InitializeData runs, so the force plate loop in SetTime does nothing before
        /// a trial is loaded.
        /// </summary>
        private Forceplate[] m_Forceplates = new Forceplate[0];
        private ValnebexCamera[] m_Cameras = new ValnebexCamera[0];

        /// <summary>
        /// SetCameraPosition moves this light along with the camera, so the scene is always lit
        /// from the viewpoint.
        /// </summary>
        private PointLight LightSource = new PointLight();

        // Walls of the cage
        private TexturedRectangle[] m_Walls = new TexturedRectangle[4];

        /// <summary>
        /// Screen text blocks for marker names and visualized values, looked up by their Text when
        /// they are repositioned.
        /// </summary>
        private List<TextBlock> m_LabelTextBlocks = new List<TextBlock>();
        private List<TextBlock> m_ValueTextBlocks = new List<TextBlock>();

        /// <summary>
        /// Primitives built by VisualizeValue; ClearVisualized hides them and empties the list.
        /// </summary>
        private List<Base3D> m_VisualizedValues = new List<Base3D>();

        private string m_HitText = "";

        // Graph animation variables
        private DispatcherTimer m_AnimationTimer = new DispatcherTimer();

        /// <summary>
        /// Trace colours, picked by trace index in VisualizeGraph.
        /// </summary>
        private Color[] m_Colours = { Colors.Red,  Colors.Green,  Colors.Blue,  Colors.DarkRed,  Colors.DarkGreen,  Colors.DarkBlue };

        /// <summary>
        /// Direction of the graph animation read by TickHandler. It is separate from m_bShowGraph,
        /// which holds the check box state.
        /// </summary>
        bool m_ShowGraph = true;

        /////////////////////
        // Member Functions//
        /////////////////////
        public Workspace3D()
        {
            // The parameterless constructor uses fixed image paths and shows the time bar.
            string wallImagePath = "C:\\ProgramData\\Valnebex\\proCalc\\viconlogo.png";
            string floorImagePath = "C:\\ProgramData\\Valnebex\\proCalc\\WoodenFloor.png";
            string walkwayImagePath = "C:\\ProgramData\\Valnebex\\proCalc\\Asphalt.jpg";
            Initialize(wallImagePath, floorImagePath, walkwayImagePath, true);
        }
        public Workspace3D(string wallImagePath, string floorImagePath, string walkwayImagePath, bool bShowTimeBar)
        {
            this.Initialize(wallImagePath, floorImagePath, walkwayImagePath, bShowTimeBar);
        }
        ~Workspace3D()
        {
        }
        /// <summary>
        /// Shared set-up for both constructors: it builds the static room, both graph pages, the
        /// light and the animation timer, then places the camera.
        /// </summary>
        private void Initialize(string wallImagePath, string floorImagePath, string walkwayImagePath, bool bShowTimeBar)
        {
            this.InitializeComponent();
            // 100000 ticks is 10 ms; InitializeData later replaces this with one video frame
            // period.
            m_Timer.Interval = new TimeSpan(100000L);
            m_Timer.Tick += new EventHandler(this.PlayTimebarHandler);
            if (!bShowTimeBar)
            {
                TBSlider.Visibility = System.Windows.Visibility.Hidden;
            }
            // This first visual holds the floor, walkway and walls. m_V3D is reassigned further
            // down, so clearing m_V3D's children never removes these surfaces.
            m_V3D = new ModelVisual3D();
            MyViewport.Children.Add(m_V3D);
            m_Floor = new TexturedRectangle("Floor", floorImagePath, ref m_V3D);
            m_Walkway = new TexturedRectangle("Walkway", walkwayImagePath, ref m_V3D);
            m_Walls[0] = new TexturedRectangle("Wall1", wallImagePath, ref m_V3D);
            m_Walls[1] = new TexturedRectangle("Wall2", wallImagePath, ref m_V3D);
            m_Walls[2] = new TexturedRectangle("Wall3", wallImagePath, ref m_V3D);
            m_Walls[3] = new TexturedRectangle("Wall4", wallImagePath, ref m_V3D);
            // The floor sits 0.1 below the walkway's plane so the two surfaces do not share the
            // same plane.
            m_Floor.SetPosition(m_DefaultFloorSize, m_DefaultFloorSize, new Point3D(0.0, 0.0, -0.1), new System.Windows.Media.Media3D.Vector3D(0.0, 0.0, 1.0));
            m_Walkway.SetPosition(m_DefaultWalkwaySize, m_DefaultWalkwaySize, new Point3D(0.0, 0.0, 0.0), new System.Windows.Media.Media3D.Vector3D(0.0, 0.0, 1.0));
            m_Walls[0].SetPosition(m_DefaultFloorSize, 0.0, new Point3D(0.0, 5000.0, m_Walls[0].m_AspectRatio * 5000.0), new System.Windows.Media.Media3D.Vector3D(0.0, -1.0, 0.0));
            m_Walls[1].SetPosition(m_DefaultFloorSize, 0.0, new Point3D(0.0, -5000.0, m_Walls[1].m_AspectRatio * 5000.0), new System.Windows.Media.Media3D.Vector3D(0.0, 1.0, 0.0));
            m_Walls[2].SetPosition(m_DefaultFloorSize, 0.0, new Point3D(5000.0, 0.0, m_Walls[2].m_AspectRatio * 5000.0), new System.Windows.Media.Media3D.Vector3D(-1.0, 0.0, 0.0));
            m_Walls[3].SetPosition(m_DefaultFloorSize, 0.0, new Point3D(-5000.0, 0.0, m_Walls[3].m_AspectRatio * 5000.0), new System.Windows.Media.Media3D.Vector3D(1.0, 0.0, 0.0));
            // A box with a fully transparent material is added to the viewport.
            BigBox bigBox = new BigBox();
            bigBox.Material = new System.Windows.Media.Media3D.DiffuseMaterial(new SolidColorBrush(Color.FromArgb(0, 0, 0, 0)));
            MyViewport.Children.Add(bigBox);
            m_GraphPage = new GraphPage2D();
            m_FullScreenGraphPage = new GraphPage2D();
            // Both pages send maximize to the same handler, which flips between the 3D view and
            // the full-screen canvas.
            m_GraphPage.MaximizeButtonClicked += new GraphPage2D.MaximizeButtonClickedHandler(MaximizeButtonClicked);
            m_FullScreenGraphPage.MaximizeButtonClicked += new GraphPage2D.MaximizeButtonClickedHandler(MaximizeButtonClicked);
            m_GraphPage.ShowMaximizeButton();
            m_FullScreenGraphPage.ShowMaximizeButton();
            m_GraphPage.Background = new SolidColorBrush(Color.FromRgb(255, 255, 255));
            m_FullScreenGraphPage.Background = new SolidColorBrush(Color.FromRgb(255, 255, 255));
            // m_GraphPage is the texture drawn on the MyGraph quad inside the 3D scene. The
            // full-screen page is an ordinary canvas child.
            MyGraph.Visual = m_GraphPage;
            MyGraphCanvas.Children.Add(m_FullScreenGraphPage);
            // Width and height are bound to the canvas's actual size, so the full-screen page
            // follows resizes.
            System.Windows.Data.Binding bind = new System.Windows.Data.Binding("ActualWidth");
            bind.Source = MyGraphCanvas;
            m_FullScreenGraphPage.SetBinding(FrameworkElement.WidthProperty, bind);
            bind = new System.Windows.Data.Binding("ActualHeight");
            bind.Source = MyGraphCanvas;
            m_FullScreenGraphPage.SetBinding(FrameworkElement.HeightProperty, bind);
            // From here on m_V3D is a visual whose content is the light. Subjects, force plates,
            // cameras, the pointer and visualized values all become its children.
            m_V3D = new ModelVisual3D();
            m_V3D.Content = this.LightSource;
            LightSource.Color = Color.FromRgb(255, 255, 255);
            LightSource.Position = new Point3D(0.0, 0.0, 0.0);
            MyViewport.Children.Add(m_V3D);
            m_Pointer = new Cylinder("", "255 255 0", ref m_V3D, 2.0);
            m_Text = new TextRect("", "255 255 0", ref m_V3D);
            m_AnimationTimer.Tick += new EventHandler(TickHandler);
            // At 4 ms per tick and 0.02 per step, a full rise or fall takes 50 ticks, about 0.2 s
            // at the requested rate.
            m_AnimationTimer.Interval = new TimeSpan(0, 0, 0, 0, 4);
            // No subjects exist yet, so the camera orbits FocalPoint plus a zero average position.
            SetCameraPosition();
        }     
        /// <summary>
        /// Toggles between the 3D viewport and the full-screen graph canvas. In both directions it
        /// moves focus to the slider.
        /// </summary>
        private void MaximizeButtonClicked(object sender)
        {
            if (MyViewport.Visibility == System.Windows.Visibility.Visible)
            {
                MyViewport.Visibility = System.Windows.Visibility.Collapsed;
                MyGraphCanvas.Visibility = System.Windows.Visibility.Visible;
                TBSlider.Focus();
            }
            else
            {
                MyViewport.Visibility = System.Windows.Visibility.Visible;
                MyGraphCanvas.Visibility = System.Windows.Visibility.Collapsed;
                TBSlider.Focus();
            }
        }
        /// <summary>
        /// Replaces all children of m_V3D with a single subject, index 0, built from the current
        /// m_DP, so a provider must already be set.
        /// </summary>
        public void LoadSubject(ref string filepath)
        {
            m_V3D.Children.Clear();
            m_Subjects.Clear();
            m_Subjects.Add(new Subject(m_DP, 0, ref m_V3D, true, false));
        }
        /// <summary>
        /// Loads a trial. It rebuilds cameras, force plates and subjects, fits the room to the
        /// data, sets up slider ticks, playback rate and events, and finally shows the first frame.
        /// </summary>
        public void InitializeData(ref DataProviderLib.DataProvider dp)
        {
            // Removes the previous trial's cameras, plates and subjects; the floor, walkway and
            // walls live on the other visual and remain.
            m_V3D.Children.Clear();
            m_Subjects.Clear();
            // Existing marker labels belong to the old subjects, so they are dropped before new
            // subjects are made.
            ClearMarkerLabelPositions();
            m_DP = dp;
            TrialNameLabel.Text = m_DP.Name;
            m_Cameras = ValnebexCamera.LoadCameras(m_DP.Path, ref m_V3D);
            m_CamBB = ValnebexCamera.GetBoundingBox(ref m_Cameras);

            //if the camera bounding box is invalid, then use the default instead
            if (m_CamBB[0] >= m_CamBB[3] || m_CamBB[1] >= m_CamBB[4] || m_CamBB[2] >= m_CamBB[5])
            {
                m_CamBB[0] = -m_DefaultFloorSize;
                m_CamBB[1] = -m_DefaultFloorSize;
                m_CamBB[3] = m_DefaultFloorSize;
                m_CamBB[4] = m_DefaultFloorSize;
            }
            // Each plate has four corners, and each corner grows FpBB so the walkway also covers
            // plates no marker reaches.
            m_Forceplates = new Forceplate[m_DP.ForcePlateCount];
            DataProviderLib.BoundingBox FpBB = new DataProviderLib.BoundingBox();
            for (int i = 0; i < m_Forceplates.Length; i++)
            {
                float[,] Corners = m_DP.GetForceplate(i).Corners;
                float[] Origin = m_DP.GetForceplate(i).Origin;
                m_Forceplates[i] = new Forceplate("200 0 0", ref m_V3D, Corners, Origin);
                for (int c = 0; c < 4; c++)
                {
                    FpBB.Expand(Corners[c, 0], Corners[c, 1], Corners[c, 2]);
                }
            }
            m_BB = new DataProviderLib.BoundingBox();
            // Grows m_BB with every marker of every subject; index i of m_Subjects matches
            // provider subject i because the list was just cleared.
            for (int i = 0; i < m_DP.SubjectCount; i++)
            {
                string SubjName = m_DP.GetSubjectName(i);
                m_Subjects.Add(new Subject(m_DP, i, ref m_V3D, false, false));
                foreach (Marker m in m_Subjects[i].m_MarkerList)
                {
                    m_DP.ExpandBoundingBox(SubjName, m.ToString(), ref m_BB);
                }
            }
            // When the provider has no subjects, one subject at index 0 is still created with the
            // last flag set, so m_Subjects holds at least one entry from here on.
            if (m_Subjects.Count() < 1)
            {
                m_Subjects.Add(new Subject(m_DP, 0, ref m_V3D, false, true));
            }
            m_BB.Expand(FpBB.Max);
            m_BB.Expand(FpBB.Min);
            m_BB.Max.X = m_BB.Max.X + 100.0;
            m_BB.Max.Y = m_BB.Max.Y + 100.0;
            m_BB.Min.X = m_BB.Min.X - 100.0;
            m_BB.Min.Y = m_BB.Min.Y - 100.0;
            m_FirstFrame = m_DP.FirstFrame;
            m_LastFrame = m_DP.LastFrame;
            // Keeps a margin of at least 1000 between the data box and the room. Example: Max.X
            // 4500 against a room edge of 5000 fails 4500 <= 4000, so the edge moves to 5500.
            if (m_BB.Max.X > m_CamBB[3] - 1000.0)
            {
                m_CamBB[3] = m_BB.Max.X + 1000.0;
            }
            if (m_BB.Min.X < m_CamBB[0] + 1000.0)
            {
                m_CamBB[0] = m_BB.Min.X - 1000.0;
            }
            if (m_BB.Max.Y > m_CamBB[4] - 1000.0)
            {
                m_CamBB[4] = m_BB.Max.Y + 1000.0;
            }
            if (m_BB.Min.Y < m_CamBB[1] + 1000.0)
            {
                m_CamBB[1] = m_BB.Min.Y - 1000.0;
            }
            // The floor covers the room box at z = -0.2, and the walkway covers the data box at z
            // = -0.1.
            m_Floor.SetPosition(m_CamBB[3] - m_CamBB[0], m_CamBB[4] - m_CamBB[1], new Point3D((m_CamBB[0] + m_CamBB[3]) / 2.0, (m_CamBB[1] + m_CamBB[4]) / 2.0, -0.2), new System.Windows.Media.Media3D.Vector3D(0.0, 0.0, 1.0));
            m_Walkway.SetPosition(m_BB.Max.X - m_BB.Min.X, m_BB.Max.Y - m_BB.Min.Y, new Point3D((m_BB.Min.X + m_BB.Max.X) / 2.0, (m_BB.Min.Y + m_BB.Max.Y) / 2.0, -0.1), new System.Windows.Media.Media3D.Vector3D(0.0, 0.0, 1.0));
            // Each wall spans one side of the room. Its height is width times the image aspect
            // ratio, and its centre sits at half that height so the bottom edge rests on z = 0.
            // Its normal points into the room.
            m_Walls[0].SetPosition(m_CamBB[3] - m_CamBB[0], (m_CamBB[3] - m_CamBB[0]) * m_Walls[0].m_AspectRatio, new Point3D((m_CamBB[0] + m_CamBB[3]) / 2.0, m_CamBB[4], (m_CamBB[3] - m_CamBB[0]) * m_Walls[0].m_AspectRatio / 2.0), new System.Windows.Media.Media3D.Vector3D(0.0, -1.0, 0.0));
            m_Walls[1].SetPosition(m_CamBB[3] - m_CamBB[0], (m_CamBB[3] - m_CamBB[0]) * m_Walls[1].m_AspectRatio, new Point3D((m_CamBB[0] + m_CamBB[3]) / 2.0, m_CamBB[1], (m_CamBB[3] - m_CamBB[0]) * m_Walls[1].m_AspectRatio / 2.0), new System.Windows.Media.Media3D.Vector3D(0.0, 1.0, 0.0));
            m_Walls[2].SetPosition(m_CamBB[4] - m_CamBB[1], (m_CamBB[4] - m_CamBB[1]) * m_Walls[2].m_AspectRatio, new Point3D(m_CamBB[3], (m_CamBB[1] + m_CamBB[4]) / 2.0, (m_CamBB[4] - m_CamBB[1]) * m_Walls[2].m_AspectRatio / 2.0), new System.Windows.Media.Media3D.Vector3D(-1.0, 0.0, 0.0));
            m_Walls[3].SetPosition(m_CamBB[4] - m_CamBB[1], (m_CamBB[4] - m_CamBB[1]) * m_Walls[3].m_AspectRatio, new Point3D(m_CamBB[0], (m_CamBB[1] + m_CamBB[4]) / 2.0, (m_CamBB[4] - m_CamBB[1]) * m_Walls[3].m_AspectRatio / 2.0), new System.Windows.Media.Media3D.Vector3D(1.0, 0.0, 0.0));
            // m_BB is now valid, so the graph can be placed.
            SetGraphPosition();
            TBSlider.Minimum = m_FirstFrame;
            TBSlider.Maximum = m_LastFrame;
            // Tick spacing is multiplied alternately by 5 and 2 (1, 5, 10, 50, 100 ...) until 20
            // ticks cover the frame span. Example: 1000 frames goes 1, 5, 10, 50 and stops because
            // 50 × 20 is not below 1000.
            int tick_unit = 1;
            int tick_mult = 5;
            while ((tick_unit * 20) < ((m_LastFrame - m_FirstFrame) + 1))
            {
                tick_unit *= tick_mult;
                if (tick_mult == 5)
                {
                    tick_mult = 2;
                }
                else
                {
                    tick_mult = 5;
                }
            }
            TBSlider.Ticks.Clear();
            // Ticks fall on multiples of tick_unit that are above the first frame and below the
            // last frame.
            for (int tick = 0; tick < m_LastFrame; tick += tick_unit)
            {
                if (tick > m_FirstFrame)
                {
                    TBSlider.Ticks.Add(tick);
                }
            }
            MyTickBar.ClearEvents(true);
            MyTickBar.s_VideoFrameRate = m_DP.VideoRate;
            // There are 1e7 ticks per second, so one timer tick equals one video frame. Example:
            // 100 Hz gives 100000 ticks, or 10 ms.
            m_Timer.Interval = new TimeSpan((long)(1e7 / MyTickBar.s_VideoFrameRate));
            for (int i = 0; i < m_DP.EventCount; i++)
            {
                MyTickBar.AddEvent(i, m_DP);
            }
            SetTime(m_FirstFrame);
        }
        public void ClearExtraEvents()
        {
            MyTickBar.ClearEvents(false);
        }

        public void AddEvent(float t, DataProviderLib.EEventTypes type)
        {
            MyTickBar.AddEvent(t, type);
        }

        /// <summary>
        /// Only sets the direction and starts the timer; TickHandler moves the height and stops the
        /// timer at either end.
        /// </summary>
        public void ShowOrHideGraph(bool bShow)
        {
            this.m_ShowGraph = bShow;
            m_AnimationTimer.Start();
        }
        /// <summary>
        /// Each tick steps the height fraction by 0.02 toward the target, clamps it to 0..1, stops
        /// the timer at a bound, and rebuilds the quad.
        /// </summary>
        private void TickHandler(object sender, EventArgs e)
        {
            m_HeightFraction += m_ShowGraph ? 0.02 : (-0.02);
            if (m_HeightFraction <= 0.0)
            {
                m_HeightFraction = 0.0;
                m_AnimationTimer.Stop();
            }
            else if (m_HeightFraction >= 1.0)
            {
                m_HeightFraction = 1.0;
                m_AnimationTimer.Stop();
            }
            SetGraphPosition();
        }
        /// <summary>
        /// Averages the subjects' m_AvgPos per axis and returns a zero vector when there are none.
        /// Example: two subjects at X 100 and 300 give X 200.
        /// </summary>
        private double[] GetSubjectsAvgPos()
        {
            double[] AvgPos = new double[3];
            for(int s = 0; s < m_Subjects.Count(); s++)
            {
                AvgPos[0] += m_Subjects[s].m_AvgPos[0];
                AvgPos[1] += m_Subjects[s].m_AvgPos[1];
                AvgPos[2] += m_Subjects[s].m_AvgPos[2];
            }
            if (m_Subjects.Count() > 0)
            {
                AvgPos[0] /= m_Subjects.Count();
                AvgPos[1] /= m_Subjects.Count();
                AvgPos[2] /= m_Subjects.Count();
            }
            return AvgPos;
        }
        /// <summary>
        /// Rebuilds the four corners of the graph quad. It stands beside the walkway, opposite the
        /// camera, and is as wide as it is tall.
        /// </summary>
        public void SetGraphPosition()
        {
            if (m_BB == null)
            {
                return;
            }
            if (!m_BB.Min.Valid || !m_BB.Max.Valid)
            {
                return;
            }
            // The half sine eases the rise. A fraction of 0 gives 0, 0.5 gives 0.5 and 1 gives 1,
            // with slow ends.
            double sine = (1.0 + Math.Sin((m_HeightFraction - 0.5) * Math.PI)) / 2.0;//half sine wave
            // The full height is the data's Z extent times m_GraphScale. The same length is used
            // for the width, so the quad is square when fully raised.
            double height = (m_BB.Max.Z - m_BB.Min.Z) * m_GraphScale;

            Point3D p1, p2, p3, p4;

            double[] pos = GetSubjectsAvgPos();
            double x = pos[0];
            double y = pos[1];

            Vector3D direction = (Vector3D)MyViewport.Camera.GetValue(ProjectionCamera.LookDirectionProperty);
            // The longer side of the data box decides which axis the quad runs along.
            if (m_BB.Max.X - m_BB.Min.X > m_BB.Max.Y - m_BB.Min.Y)//walk horizontally
            {
                // The camera's look direction picks the edge: looking toward +Y puts the quad on
                // the Max.Y edge, otherwise on the Min.Y edge. The offset's sign flips with the
                // edge.
                if (direction.Y > 0)
                {
                    x -= m_GraphOffset;
                    p1 = new Point3D(x - height, m_BB.Max.Y, height * sine);
                    p2 = new Point3D(x - height, m_BB.Max.Y, 0.0);
                    p3 = new Point3D(x, m_BB.Max.Y, 0.0);
                    p4 = new Point3D(x, m_BB.Max.Y, height * sine);
                }
                else
                {
                    x += m_GraphOffset;
                    p1 = new Point3D(x + height, m_BB.Min.Y, height * sine);
                    p2 = new Point3D(x + height, m_BB.Min.Y, 0.0);
                    p3 = new Point3D(x, m_BB.Min.Y, 0.0);
                    p4 = new Point3D(x, m_BB.Min.Y, height * sine);
                }
            }
            else//walk vertically
            {
                if (direction.X > 0)
                {
                    y -= m_GraphOffset;
                    p1 = new Point3D(m_BB.Max.X, y, height * sine);
                    p2 = new Point3D(m_BB.Max.X, y, 0.0);
                    p3 = new Point3D(m_BB.Max.X, y - height, 0.0);
                    p4 = new Point3D(m_BB.Max.X, y - height, height * sine);
                }
                else
                {
                    y += m_GraphOffset;
                    p1 = new Point3D(m_BB.Min.X, y, height * sine);
                    p2 = new Point3D(m_BB.Min.X, y, 0.0);
                    p3 = new Point3D(m_BB.Min.X, y + height, 0.0);
                    p4 = new Point3D(m_BB.Min.X, y + height, height * sine);
                }
            }
            // Only the mesh's positions are replaced, in the order top, bottom, bottom, top; the
            // rest of the mesh is left as it is.
            MeshGeometry3D mesh = (MeshGeometry3D)MyGraph.Geometry;
            mesh.Positions.Clear();
            mesh.Positions.Add(p1);
            mesh.Positions.Add(p2);
            mesh.Positions.Add(p3);
            mesh.Positions.Add(p4);
        }
        /// <summary>
        /// Turns the spherical camera values into a position and look direction. Example: longitude
        /// 0, latitude π/18 and distance 10000 give direction (0, -9848, -1736), so the camera sits
        /// 9848 along +Y and 1736 up from the target and looks down toward -Y.
        /// </summary>
        public void SetCameraPosition()
        {
            Camera cam = this.MyViewport.Camera;
            Point3D pos = new Point3D();
            Vector3D direction = new Vector3D();

            direction.X = (-Distance * Math.Sin(Longitude) * Math.Cos(Latitude));
            direction.Y = (-Distance * Math.Cos(Longitude) * Math.Cos(Latitude));
            direction.Z = (-Distance * Math.Sin(Latitude));

            double[] AvgPos = GetSubjectsAvgPos();

            // The subjects' average X and Y are added so the view follows the subjects as frames
            // change; their average Z is not used.
            pos.X = FocalPoint.X + AvgPos[0] - direction.X;
            pos.Y = FocalPoint.Y + AvgPos[1] - direction.Y;
            pos.Z = FocalPoint.Z - direction.Z;

            cam.SetValue(ProjectionCamera.PositionProperty, pos);
            cam.SetValue(ProjectionCamera.LookDirectionProperty, direction);
            this.LightSource.SetValue(PointLightBase.PositionProperty, pos);
            // Labels follow the new projection, and only blocks that already exist are moved.
            if (m_LabelTextBlocks.Count() > 0)
            {
                SetMarkerLabelPositions();
            }
            if (m_ValueTextBlocks.Count() > 0)
            {
                SetValueTextblockPosition();
            }
        }
        /// <summary>
        /// Projects every marker to screen space and centres its name block there. A block is
        /// created the first time a name is seen, and occluded markers hide their block.
        /// </summary>
        private void SetMarkerLabelPositions()
        {
            foreach (Subject s in this.m_Subjects)
            {
                foreach (Marker marker in s.m_MarkerList)
                {
                    Point pt = VertexToScreenPt(marker.GetPosition());
                    // Blocks are matched by text, so markers with equal names share one block,
                    // placed at whichever of them comes last.
                    TextBlock tb = m_LabelTextBlocks.Find(item => item.Text == marker.ToString());
                    if (tb == null)
                    {
                        // Copies the Label2D template by saving it to XAML and reading it back,
                        // giving a new element that can be added to the canvas.
                        tb = (TextBlock)XamlReader.Load(XmlReader.Create(new StringReader(XamlWriter.Save(Label2D))));
                        this.m_LabelTextBlocks.Add(tb);
                        this.LabelCanvas.Children.Add(tb);
                        tb.Text = marker.ToString();
                        tb.MouseDown += tb_MouseDown;
                        tb.Tag = marker;
                    }
                    tb.Visibility = marker.m_bOccluded ? Visibility.Collapsed : Visibility.Visible;
                    // Measuring against a large size fills DesiredSize before layout, so the block
                    // can be centred on the point right away.
                    tb.Measure(new Size(1000, 1000));
                    tb.SetValue(Canvas.LeftProperty, pt.X - tb.DesiredSize.Width / 2.0);
                    tb.SetValue(Canvas.TopProperty, pt.Y - tb.DesiredSize.Height / 2.0);
                }
            }
        }
        /// <summary>
        /// Does nothing while the values check box is unchecked. Otherwise it rebuilds one centred
        /// block per distinct value text; values with the same text share the first value's block
        /// and position.
        /// </summary>
        private void SetValueTextblockPosition()
        {
            if (this.ShowValuesCheckBox.IsChecked == false)
            {
                return;
            }
            ClearValueTextblockPositions();     // clear previous ones, then pull placed ones from list, or if they don't exist then create.
 
            foreach (Base3D vv in this.m_VisualizedValues)
            {
                if (!string.IsNullOrEmpty(vv.ToString()))
                {
                    TextBlock tb = m_ValueTextBlocks.Find(item => item.Text == vv.ToString());
                    if (tb == null)
                    {                     
                        Point pt = VertexToScreenPt(vv.GetPosition());
                        tb = (TextBlock)XamlReader.Load(XmlReader.Create(new StringReader(XamlWriter.Save(Value2D))));
                        this.m_ValueTextBlocks.Add(tb);
                        this.LabelCanvas.Children.Add(tb);
                        tb.Text = vv.ToString();
                        tb.MouseDown += tb_MouseDown;
                        tb.Visibility = Visibility.Visible;
                        tb.Measure(new Size(1000, 1000));
                        tb.SetValue(Canvas.LeftProperty, pt.X - tb.DesiredSize.Width / 2.0);
                        tb.SetValue(Canvas.TopProperty, pt.Y - tb.DesiredSize.Height / 2.0);
                    }                  
                }              
            }
        }
        private void tb_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Single clicks only; the second press of a double click has ClickCount 2 and is
            // ignored.
            if (e.ClickCount == 1)
            {
                this.LabelClicked(this, ((TextBlock)sender).Text);
            }
        }
        private void ClearMarkerLabelPositions()
        {
            foreach (TextBlock tb in this.m_LabelTextBlocks)
            {
                this.LabelCanvas.Children.Remove(tb);
            }
            this.m_LabelTextBlocks.Clear();
        }
        private void ClearValueTextblockPositions()
        {
            foreach (TextBlock tb in this.m_ValueTextBlocks)
            {
                this.LabelCanvas.Children.Remove(tb);
            }
            this.m_ValueTextBlocks.Clear();
        }
        /////////////////////
        //Event Handlers
        /////////////////////
        protected override void OnPreviewKeyDown(System.Windows.Input.KeyEventArgs e)
        {
            switch (e.Key)
            {
                case System.Windows.Input.Key.F5:
                    {
                        this.F5Pressed(this);
                        break;
                    }
                case System.Windows.Input.Key.Space:
                    {
                        e.Handled = true;
                        // Ctrl+Space flips the labels check box, whose Checked and Unchecked
                        // handlers create or remove the label blocks; plain Space starts or stops
                        // playback.
                        if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl))
                        {
                            ShowLabelsCheckBox.IsChecked = !ShowLabelsCheckBox.IsChecked;
                        }
                        else
                        {
                            if (m_Timer.IsEnabled)
                            {
                                m_Timer.Stop();
                            }
                            else
                            {
                                m_Timer.Start();
                            }
                        }
                        break;
                    }
                case System.Windows.Input.Key.Right:
                    {
                        // The arrow keys step exactly one frame and stay inside the slider range.
                        if (TBSlider.Value < TBSlider.Maximum)
                            TBSlider.Value += 1.0;

                        e.Handled = true;
                        break;
                    }
                case System.Windows.Input.Key.Left:
                    {
                        if (TBSlider.Value > TBSlider.Minimum)
                            TBSlider.Value -= 1.0;


                        e.Handled = true;
                        break;
                    }
            }
            base.OnPreviewKeyDown(e);
        }
        /// <summary>
        /// Advances one frame per tick. Past the maximum it sets 0, which the slider coerces up to
        /// its Minimum, so playback loops.
        /// </summary>
        private void PlayTimebarHandler(object sender, EventArgs e)
        {
            if (TBSlider.Value + 1.0 > TBSlider.Maximum)
            {
                TBSlider.Value = 0.0;
                return;
            }
            TBSlider.Value += 1.0;
        }
        /// <summary>
        /// Ends every drag mode, whether camera or graph, and releases the mouse.
        /// </summary>
        public void OnViewportMouseUp(object sender, MouseEventArgs args)
        {
            Mouse.Capture(null);
            m_bMouseCaptured = false;
            m_bGraphCaptured = false;
        }
        /// <summary>
        /// Builds the world-to-camera matrix. lookDir points back from the target. upDir
        /// (UpDirection × back) fills the X column, and rightDir (back × upDir) fills the Y column.
        /// The offsets are the negated projections of the camera position, so the camera maps to
        /// the origin.
        /// </summary>
        private static Matrix3D GetViewMatrix(PerspectiveCamera camera)
        {
            Vector3D lookDir = -camera.LookDirection;
            lookDir.Normalize();

            Vector3D upDir = Vector3D.CrossProduct(camera.UpDirection, lookDir);
            upDir.Normalize();

            Vector3D rightDir = Vector3D.CrossProduct(lookDir, upDir);

            Vector3D position = (Vector3D)camera.Position;
            double offsetX = -Vector3D.DotProduct(upDir, position);
            double offsetY = -Vector3D.DotProduct(rightDir, position);
            double offsetZ = -Vector3D.DotProduct(lookDir, position);

            return new Matrix3D(upDir.X, rightDir.X, lookDir.X, 0, upDir.Y, rightDir.Y, lookDir.Y, 0, upDir.Z, rightDir.Z, lookDir.Z, 0, offsetX, offsetY, offsetZ, 1);
        }
        /// <summary>
        /// Projects a world point to viewport pixels the same way the perspective camera does;
        /// markers, values and hover labels are all placed with this.
        /// </summary>
        public Point VertexToScreenPt(Point3D point)
        {
            PerspectiveCamera cam = MyViewport.Camera as PerspectiveCamera;
            point = GetViewMatrix(cam).Transform(point);

            // A perspective camera's FieldOfView is horizontal, so this scale normalises by half
            // the width. That is why both screen axes below are scaled by half the ActualWidth.
            double fovy = (Math.PI * cam.FieldOfView) / 180.0;
            double near = cam.NearPlaneDistance;
            double far = cam.FarPlaneDistance;

            double yscale = 1 / Math.Tan(fovy / 2);
            // With an infinite far plane, the depth scale tends to -1.
            double zscale = far == double.PositiveInfinity ? -1 : far / (near - far);
            double ztrans = near * zscale;

            Matrix3D projectionMatrix = new Matrix3D(yscale, 0, 0, 0,   0, yscale, 0, 0,   0, 0, zscale, -1,   0, 0, ztrans, 0);

            // Transforming a Point3D divides by w, leaving X and Y from -1 to 1 across the width.
            // Example: X = 1 lands on the right edge, X = 0 on the centre, and Y grows upward,
            // hence the subtraction.
            point = projectionMatrix.Transform(point);
            double xtrans = MyViewport.ActualWidth;
            double ytrans = MyViewport.ActualHeight;
            return new Point(xtrans / 2.0 + point.X * xtrans / 2.0, ytrans / 2.0 - point.Y * xtrans / 2.0);
        }
        /// <summary>
        /// Hit-test callback, called for hits nearest first. A hit on the graph quad sets
        /// m_bMouseOverGraph and stops at once. Otherwise each subject is asked for the primitive
        /// behind the mesh, and the first one with a name is recorded and stops the test. Continue
        /// passes on to the next hit behind.
        /// </summary>
        public HitTestResultBehavior HTResult(System.Windows.Media.HitTestResult rawResult)
        {
            RayHitTestResult rayResult = rawResult as RayHitTestResult;
            m_bMouseOverGraph = false;
            m_HitGeo = null;
            if (rayResult != null)
            {
                RayMeshGeometry3DHitTestResult rayMeshResult = rayResult as RayMeshGeometry3DHitTestResult;
                if (rayMeshResult != null)
                {
                    GeometryModel3D hitgeo = rayMeshResult.ModelHit as GeometryModel3D;
                    if (hitgeo.Geometry == this.MyGraph.Geometry)//is the graph
                    {
                        m_bMouseOverGraph = true;
                        return HitTestResultBehavior.Stop;
                    }
                    if (hitgeo != null)
                    {
                        for(int s = 0; s < m_Subjects.Count(); s++)
                        {
                            Base3D hitItem = this.m_Subjects[s].GetPrimitiveFromGeo(ref hitgeo);
                            if (hitItem != null && !string.IsNullOrEmpty(hitItem.ToString()))
                            {
                                m_HitPoint = hitItem.GetPosition();
                                m_HitText = hitItem.ToString();
                                m_HitGeo = hitItem;

                                return HitTestResultBehavior.Stop;                                
                            } 
                        }
                    }
                }
            }
            return HitTestResultBehavior.Continue;
        }
        /// <summary>
        /// Runs the hit test first, so one press both reports a clicked name and picks the drag
        /// mode: graph when the quad is hit, camera otherwise.
        /// </summary>
        public void OnViewportMouseDown(object sender, MouseEventArgs args)
        {
            // Focusing the viewport lets the key handling keep working after a click.
            MyViewport.Focus();
            System.Windows.Media.PointHitTestParameters ht = new System.Windows.Media.PointHitTestParameters(args.GetPosition(this.MyViewport));
            VisualTreeHelper.HitTest(this.MyViewport, null, new HitTestResultCallback(this.HTResult), ht);
            if (!string.IsNullOrEmpty(this.m_HitText) && this.m_HitGeo != null)
            {
                if (args.LeftButton == MouseButtonState.Pressed)
                {
                    this.LabelClicked(this, this.m_HitText);
                }
            }
            if (m_bMouseOverGraph)
            {
                m_bGraphCaptured = Mouse.Capture(MyViewport);
            }
            else
            {
                m_bMouseCaptured = Mouse.Capture(MyViewport);
            }
            ButtonDownPos = Mouse.GetPosition(MyViewport);
        }
        /// <summary>
        /// Handles a mouse move in one of three modes. With the graph captured it drags or scales
        /// the graph. With the camera captured it pans, orbits or zooms. With nothing captured it
        /// runs a hover hit test and shows a name label.
        /// </summary>
        public void OnViewportMouseMove(object sender, MouseEventArgs args)
        {
            Camera cam = this.MyViewport.Camera;
            Vector3D direction = (Vector3D)cam.GetValue(ProjectionCamera.LookDirectionProperty);
            Vector3D up = (Vector3D)cam.GetValue(ProjectionCamera.UpDirectionProperty);
            if (m_bGraphCaptured)//move, scale the map
            {
                if (args.LeftButton == MouseButtonState.Pressed && args.RightButton == MouseButtonState.Released)//move
                {
                    Point pos = Mouse.GetPosition(MyViewport);
                    // Move: 10 scene units per pixel of horizontal travel.
                    this.m_GraphOffset += 10.0 * (pos.X - ButtonDownPos.X);
                    ButtonDownPos = pos;
                    SetGraphPosition();
                }
                else if (args.LeftButton == MouseButtonState.Released && args.RightButton == MouseButtonState.Pressed)//scale
                {
                    Point pos = Mouse.GetPosition(MyViewport);
                    // Scale: 1% per pixel, and moving down shrinks. Example: 10 pixels down
                    // multiplies the scale by 0.9.
                    this.m_GraphScale *= (1.0 - 0.01 * (pos.Y - ButtonDownPos.Y));
                    if(this.m_GraphScale < 0.1)
                    {
                        this.m_GraphScale = 0.1;
                    }
                    if (this.m_GraphScale > 5.0)
                    {
                        this.m_GraphScale = 5.0;
                    }
                    ButtonDownPos = pos;
                    SetGraphPosition();
                }
            }
            else//rotate the camera or zoom in and out
            {
                if (m_bMouseCaptured)
                {
                    Point pos = Mouse.GetPosition(MyViewport);
                    if (args.LeftButton == MouseButtonState.Pressed && args.RightButton == MouseButtonState.Pressed)//drag the view around
                    {
                        // Pan: direction × up is the screen's right axis, and right × direction is
                        // its up axis. The focal point moves 10 units per pixel along them so the
                        // scene follows the pointer.
                        Vector3D tmp = Vector3D.CrossProduct(direction, up);
                        tmp.Normalize();
                        FocalPoint = FocalPoint - (10.0 * tmp * (pos.X - ButtonDownPos.X));
                        tmp = Vector3D.CrossProduct(tmp, direction);
                        tmp.Normalize();
                        FocalPoint = FocalPoint + (10.0 * tmp * (pos.Y - ButtonDownPos.Y));
                    }
                    else if (args.LeftButton == MouseButtonState.Pressed)//rotate the Camera
                    {
                        double viewportHeight = (double)MyViewport.GetValue(FrameworkElement.ActualHeightProperty);
                        double viewportWidth = (double)MyViewport.GetValue(FrameworkElement.ActualWidthProperty);
                        // Orbit: dragging across the full width turns one full circle of
                        // longitude, and the full height spans π of latitude. Longitude is then
                        // wrapped into 0..2π and latitude clamped symmetrically to the fixed
                        // limit.
                        Longitude += (2.0 * Math.PI) * (pos.X - ButtonDownPos.X) / viewportWidth;
                        Latitude -= Math.PI * (ButtonDownPos.Y - pos.Y) / viewportHeight;
                        while (Longitude > 2.0 * Math.PI) Longitude -= 2.0 * Math.PI;
                        while (Longitude < 0.0) Longitude += 2.0 * Math.PI;
                        if (Latitude > 1.5629814196964147) Latitude = 1.5629814196964147;
                        if (Latitude < -1.5629814196964147) Latitude = -1.5629814196964147;
                    }
                    else if (args.RightButton == MouseButtonState.Pressed)//zoom in and out
                    {
                        // Zoom: distance scales by 1 + dy/200, so 20 pixels down gives ×1.1. It is
                        // then clamped between 25 and 1000000.
                        Distance *= (1.0 + (pos.Y - ButtonDownPos.Y) / 200.0);
                        Distance = Math.Min(Distance, 1000000.0);
                        Distance = Math.Max(Distance, 25.0);
                    }
                    SetCameraPosition();
                    ButtonDownPos = pos;
                }
                else//highlight markers
                {
                    System.Windows.Media.PointHitTestParameters ht = new System.Windows.Media.PointHitTestParameters(args.GetPosition(MyViewport));
                    m_HitText = "";
                    VisualTreeHelper.HitTest(this.MyViewport, null, new HitTestResultCallback(this.HTResult), ht);
                    // The hover label is shown only while no marker labels are on screen. It goes
                    // to the right of the point unless it would run past the canvas edge, in which
                    // case it goes to the left.
                    if (!string.IsNullOrEmpty(m_HitText) && m_LabelTextBlocks.Count() == 0)
                    {
                        Point pos = VertexToScreenPt(this.m_HitPoint);
                        Label2D.Text = m_HitText;
                        Label2D.Measure(new Size(1000, 1000));
                        if (pos.X + m_TextBlockMargin + Label2D.ActualWidth < this.LabelCanvas.ActualWidth)
                        {
                            Label2D.SetValue(Canvas.LeftProperty, pos.X + m_TextBlockMargin);               // put to right of mouse position
                        }
                        else
                        {
                            Label2D.SetValue(Canvas.LeftProperty, pos.X - Label2D.DesiredSize.Width - m_TextBlockMargin);       // put to left of mouse position
                        }
                        Label2D.SetValue(Canvas.TopProperty, pos.Y - Label2D.DesiredSize.Height / 2.0);     // center in height
                        Label2D.Visibility = System.Windows.Visibility.Visible;
                    }
                    else
                    {
                        Label2D.Visibility = System.Windows.Visibility.Collapsed;
                    }
                }
            }
        }
        /// <summary>
        /// Moves every subject to the frame, then updates the graph, camera, both graph cursors and
        /// every force plate. The camera is placed after the subjects move, so it tracks their new
        /// average position.
        /// </summary>
        private void SetTime(int FrameNumber)
        {
            m_CurrentFrame = FrameNumber;
            for (int s = 0; s < m_Subjects.Count(); s++)
            {
                this.m_Subjects[s].NewFrameAvailable(m_DP, FrameNumber);
                SetGraphPosition();
                SetCameraPosition();
                this.m_GraphPage.SetHorizontalCursorValue(FrameNumber);
                this.m_FullScreenGraphPage.SetHorizontalCursorValue(FrameNumber);
                for (int i = 0; i < m_Forceplates.Length; i++)
                {
                    double[] forceAndMoment = m_DP.GetForcesAndMoments(i, FrameNumber);
                    m_Forceplates[i].NewFrameAvailable(forceAndMoment);
                }
            }
        }
        private void TBSlider_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            if (this.NewFrame != null)
                this.NewFrame(this, (int)this.TBSlider.Value);
            SetTime((int)this.TBSlider.Value);
        }
        public int GetCurrentFrameNumber()
        {
            return m_CurrentFrame;
        }
        /// <summary>
        /// Raises Maximum by one and lowers it again, leaving the range as it was.
        /// </summary>
        public void UpdateTimebar()
        {
            this.TBSlider.Maximum += 1.0;
            this.TBSlider.Maximum -= 1.0;
        }
        /// <summary>
        /// Redraws the current frame from the provider.
        /// </summary>
        public void Update()
        {
            SetTime(m_CurrentFrame);
        }
        public void ClearVisualized()
        {
            foreach (Base3D VV in m_VisualizedValues)
            {
                VV.Hide();
            }
            m_VisualizedValues.Clear();
        }
        /// <summary>
        /// Replaces the traces on both graph pages. A null array hides the graph. A row with one
        /// value is spread over the whole trial as a constant line.
        /// </summary>
        public void VisualizeGraph(string name, ref double[][] values, int startFrameNumber)
        {
            m_GraphPage.RemoveAllTraces();
            m_FullScreenGraphPage.RemoveAllTraces();
            if (values == null)
            {
                ShowOrHideGraph(false);
                return;
            }
            for (int i = 0; i < values.Length; i++)
            {
                if (values[i].Length == 1)//static number
                {
                    double[] staticvalue = new double[m_LastFrame - m_FirstFrame + 1];
                    for (int j = 0; j < staticvalue.Length; j++)
                    {
                        staticvalue[j] = values[i][0];
                    }
                    // Trace colours are chosen by index from m_Colours, starting again after the last.
                    m_GraphPage.AddTrace(name, m_Colours[i % m_Colours.Length], ref staticvalue);
                    m_FullScreenGraphPage.AddTrace(name, m_Colours[i % m_Colours.Length], ref staticvalue);
                }
                else
                {
                    m_GraphPage.AddTrace(name, m_Colours[i % m_Colours.Length], ref values[i]);
                    m_FullScreenGraphPage.AddTrace(name, m_Colours[i % m_Colours.Length], ref values[i]);
                }
            }
            // The first row's length sets the horizontal range. Example: start 10 with 91 values
            // gives 10 to 100, and a constant first row gives the trial range.
            if (values[0].Length == 1)
            {
                m_GraphPage.SetHorizontalRange(m_FirstFrame, m_LastFrame);
                m_FullScreenGraphPage.SetHorizontalRange(m_FirstFrame, m_LastFrame);
            }
            else
            {
                m_GraphPage.SetHorizontalRange(startFrameNumber, startFrameNumber + values[0].Length - 1);
                m_FullScreenGraphPage.SetHorizontalRange(startFrameNumber, startFrameNumber + values[0].Length - 1);
            }
            // Raises or lowers the graph to match the check box state.
            this.ShowOrHideGraph(m_bShowGraph);
        }
        /// <summary>
        /// Replaces the visualized values. Only a root element named Visual is read. Its Name and
        /// Value attributes become a "Name: Value" text given to every child visual, and each child
        /// element that GenerateVisual turns into a primitive is updated from that element and
        /// kept.
        /// </summary>
        public void VisualizeValue(ref XElement xe)
        {
            ClearVisualized();
            ClearValueTextblockPositions();
            if (xe.Name.LocalName == "Visual")
            {
                string value = "";
                if (xe.Attribute("Name") != null && xe.Attribute("Value") != null)
                {
                    value = xe.Attribute("Name").Value + ": " + xe.Attribute("Value").Value;
                }
                foreach (XElement v in xe.Elements())
                {
                    Base3D vv = Base3D.GenerateVisual(v, value, ref m_V3D);
                    if (vv != null)
                    {
                        vv.UpdateVisual(v);
                        this.m_VisualizedValues.Add(vv);
                    }
                }
            }
            SetValueTextblockPosition();     // now we have added text values into textblock list
        }
        private void ShowGraphCheckBox_Checked(object sender, RoutedEventArgs e)
        {
            // Only stores the state and notifies; the graph moves the next time VisualizeGraph
            // calls ShowOrHideGraph with it.
            this.m_bShowGraph = true;
            if (this.m_DP != null)
            {
                this.ShowGraphChanged(this);
            }
        }
        private void ShowGraphCheckBox_Unchecked(object sender, RoutedEventArgs e)
        {
            this.m_bShowGraph = false;
            if (this.m_DP != null)
            {
                this.ShowGraphChanged(this);
            }
        }

        private void ShowLabelsCheckBox_Checked(object sender, RoutedEventArgs e)
        {
            SetMarkerLabelPositions();
        }

        private void ShowLabelsCheckBox_Unchecked(object sender, RoutedEventArgs e)
        {
            // Removing the blocks also brings back the hover label, which appears only while no
            // marker label blocks exist.
            ClearMarkerLabelPositions();
        }

        private void ShowValuesCheckBox_Checked(object sender, RoutedEventArgs e)
        {
            SetValueTextblockPosition();
        }

        private void ShowValuesCheckBox_Unchecked(object sender, RoutedEventArgs e)
        {
            // The blocks are rebuilt by SetValueTextblockPosition when the box is checked again.
            ClearValueTextblockPositions();
        }

        private void ShowPointsCheckBox_Checked(object sender, RoutedEventArgs e)
        {

        }

        private void ShowPointsCheckBox_Unchecked(object sender, RoutedEventArgs e)
        {

        }

        private void ShowSegmentsCheckBox_Checked(object sender, RoutedEventArgs e)
        {

        }

        private void ShowSegmentsCheckBox_Unchecked(object sender, RoutedEventArgs e)
        {

        }
    }
}
