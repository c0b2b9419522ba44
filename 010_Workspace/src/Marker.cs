/*
 * Draws a point as a sphere, remembers its last visible position, and hides the sphere while the
 * point is occluded.
 */
using System;
using System.Windows.Media.Media3D;
using Primitive3DSurfaces;

namespace Workspace
{
    public class Marker : WithPrimitive3D
    {
        private Sphere3D m_Sphere = new Sphere3D();

        /// <summary>
        /// Holds the last visible position; occluded updates leave it unchanged.
        /// </summary>
        public double[] m_LastPosition = new double[3];
        public bool m_bOccluded = true;

        public Marker(string Name, string RGBColor, ref ModelVisual3D v3d) :
            base(ref v3d, Name, RGBColor, 255)
        {
            // Uses the radius last given to the other constructor, which is 20 until then.
            m_Scale.ScaleX = Base3D.s_LastUsedRadius;
            m_Scale.ScaleY = Base3D.s_LastUsedRadius;
            m_Scale.ScaleZ = Base3D.s_LastUsedRadius;
        }

        public Marker(string Name, string RGBColor, double radius, ref ModelVisual3D v3d) :
            base(ref v3d, Name, RGBColor, 255)
        {
            m_Scale.ScaleX = radius;
            m_Scale.ScaleY = radius;
            m_Scale.ScaleZ = radius;
            s_LastUsedRadius = radius;
        }

        protected override Primitive3D Get3DPrimitive()
        {
            return m_Sphere;
        }

        /// <summary>
        /// Euclidean distance between the last positions, e.g. (0,0,0) to (3,4,0) gives 5; if
        /// either marker is occluded it returns double.MaxValue, so a nearest-marker search passes
        /// over hidden ones.
        /// </summary>
        public double DistanceTo(ref Marker Other)
        {
            if (!m_bOccluded && !Other.m_bOccluded
                && m_LastPosition != null && Other.m_LastPosition != null)
            {
                return Math.Sqrt(
                    (m_LastPosition[0] - Other.m_LastPosition[0]) * (m_LastPosition[0] - Other.m_LastPosition[0]) +
                    (m_LastPosition[1] - Other.m_LastPosition[1]) * (m_LastPosition[1] - Other.m_LastPosition[1]) +
                    (m_LastPosition[2] - Other.m_LastPosition[2]) * (m_LastPosition[2] - Other.m_LastPosition[2]));
            }
            return double.MaxValue;
        }
        
        /// <summary>
        /// Occlusion hides the sphere without moving it; otherwise the position is stored, applied
        /// to the translation, and the sphere is shown.
        /// </summary>
        public void SetPosition(double x, double y, double z, bool occluded)
        {
            m_bOccluded = occluded;
            if (m_bOccluded)
            {
                Hide();
            }
            else
            {
                m_LastPosition[0] = x;
                m_LastPosition[1] = y;
                m_LastPosition[2] = z;
                m_Trans.OffsetX = m_LastPosition[0];
                m_Trans.OffsetY = m_LastPosition[1];
                m_Trans.OffsetZ = m_LastPosition[2];
                Show();
            }
        }

        /// <summary>
        /// X, Y and Z must all be present to show the marker, which also clears occlusion;
        /// otherwise the marker is only hidden.
        /// </summary>
        public override void UpdateVisual(System.Xml.Linq.XElement xe)
        {
            if (xe.Attribute("X") != null && xe.Attribute("Y") != null && xe.Attribute("Z") != null)
            {
                SetPosition(
                    ParseDouble(xe.Attribute("X").Value),
                    ParseDouble(xe.Attribute("Y").Value),
                    ParseDouble(xe.Attribute("Z").Value),
                    false);
            }
            else
                this.Hide();
        }

        public void NewFrameAvailable(double x, double y, double z, bool occluded)
        {
            SetPosition(x, y, z, occluded);
        }
    }
}
