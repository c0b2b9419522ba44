/*
 * Draws a stick between two markers as a cylinder whose radius is half of Base3D.s_LastUsedRadius
 * at the moment of construction. On each frame it reads both markers' last positions and spans the
 * cylinder from the first marker to the second. If either marker has no position yet or is
 * occluded, it hides the stick instead.
 */
using System.Windows.Media.Media3D;
using DataProviderLib;
using Primitive3DSurfaces;
using VSKLibrary;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Controls;

namespace Workspace
{
    public class Stick : Cylinder
    {
        private Marker m_rMarker1;
        private Marker m_rMarker2;

        public Stick(ref Marker m1, ref Marker m2, string RGBColor, ref ModelVisual3D v3d) : base(m1.ToString() + "-" + m2.ToString(), RGBColor, ref v3d, Base3D.s_LastUsedRadius / 2)
        {
            m_rMarker1 = m1;
            m_rMarker2 = m2;
        }

        // Called by Subject, when a new frame of marker data is available.
        public void NewFrameAvailable()
        {
            // A marker's position array can still be null before it has received any data, so both
            // are checked before their elements are read.
            if (m_rMarker1.m_LastPosition != null && m_rMarker2.m_LastPosition != null && !m_rMarker1.m_bOccluded && !m_rMarker2.m_bOccluded)
            {
                // v runs from marker 1 to marker 2, so SetPosition centres the cylinder at their
                // midpoint and orients it along the line joining them.
                Vector3D v = new Vector3D(m_rMarker2.m_LastPosition[0] - m_rMarker1.m_LastPosition[0], m_rMarker2.m_LastPosition[1] - m_rMarker1.m_LastPosition[1], m_rMarker2.m_LastPosition[2] - m_rMarker1.m_LastPosition[2]);
                Point3D p = new Point3D(m_rMarker1.m_LastPosition[0], m_rMarker1.m_LastPosition[1], m_rMarker1.m_LastPosition[2]);
                SetPosition(p, v);
            }
            else Hide();
        }
   }
}
