/*
 * Draws a coordinate frame as an origin marker with red, green and blue axis vectors, all sharing
 * the segment's name. SetMatrix and UpdateVisual both turn a rotation into three scaled axis
 * vectors and place them at the origin. Show, Hide and GetPosition forward to the parts.
 */
using System;
using System.Windows.Media.Media3D;
using System.Xml.Linq;

namespace Workspace
{
    public class Segment : Base3D
    {
        private Marker m_Origin;
        private Vector m_XAxis;
        private Vector m_YAxis;
        private Vector m_ZAxis;
        
        public Segment(string name, ref ModelVisual3D v3d) :
            base(ref v3d, name)
        {
            m_Origin = new Marker(name, "255 255 255", ref v3d);
            m_XAxis = new Vector(name, "255 0 0", ref v3d);
            m_YAxis = new Vector(name, "0 255 0", ref v3d);
            m_ZAxis = new Vector(name, "0 0 255", ref v3d);
        }

        public override void Show()
        {
            m_Origin.Show();
            m_XAxis.Show();
            m_YAxis.Show();
            m_ZAxis.Show();
        }

        public override void Hide()
        {
            m_Origin.Hide();
            m_XAxis.Hide();
            m_YAxis.Hide();
            m_ZAxis.Hide();
        }

        public override Point3D GetPosition()
        {
            return m_Origin.GetPosition();
        }

        public void SetMatrix(Matrix3D m)
        {
            const double axisLength = 200.0;
            Vector3D x = new Vector3D(axisLength, 0.0, 0.0);
            Vector3D y = new Vector3D(0.0, axisLength, 0.0);
            Vector3D z = new Vector3D(0.0, 0.0, axisLength);

            // Multiplying a Vector3D by the matrix applies rotation and scale but not translation,
            // so the position is read separately from the offsets; with the identity, x stays
            // (200,0,0).
            x *= m;
            y *= m;
            z *= m;

            Point3D pos = new Point3D(m.OffsetX, m.OffsetY, m.OffsetZ);
            m_Origin.SetPosition(pos.X, pos.Y, pos.Z, false);
            m_XAxis.SetPosition(pos, x);
            m_YAxis.SetPosition(pos, y);
            m_ZAxis.SetPosition(pos, z);
        }

        /// <summary>
        /// Expects the child elements Rotation, Point and Number; if any is missing, or any parse
        /// throws, the segment is hidden.
        /// </summary>
        public override void UpdateVisual(XElement xe)
        {
            try
            {
                XElement xrot = xe.Element("Rotation");
                XElement xpoint = xe.Element("Point");
                XElement xlength = xe.Element("Number");

                if (xrot != null && xpoint != null && xlength != null)
                {
                    double length = ParseDouble(xlength.Attribute("Value").Value);
                    Point3D pos = new Point3D();
                    pos.X = ParseDouble(xpoint.Attribute("X").Value);
                    pos.Y = ParseDouble(xpoint.Attribute("Y").Value);
                    pos.Z = ParseDouble(xpoint.Attribute("Z").Value);

                    // Rotation holds nine numbers separated by single spaces, filled row by row
                    // into M11..M33; any other count leaves the segment as it was, neither updated
                    // nor hidden.
                    string[] rotationValues = xrot.Attribute("Value").Value.Split(' ');

                    if (rotationValues.Length == 9)
                    {
                        Matrix3D m = new Matrix3D(
                            ParseDouble(rotationValues[0]), ParseDouble(rotationValues[1]), ParseDouble(rotationValues[2]), 0.0,
                            ParseDouble(rotationValues[3]), ParseDouble(rotationValues[4]), ParseDouble(rotationValues[5]), 0.0,
                            ParseDouble(rotationValues[6]), ParseDouble(rotationValues[7]), ParseDouble(rotationValues[8]), 0.0,
                            0.0, 0.0, 0.0, 1.0);

                        // Number sets the axis length: rotation "1 0 0 0 1 0 0 0 1" with length
                        // 100 gives axes (100,0,0), (0,100,0) and (0,0,100).
                        Vector3D x = new Vector3D(length, 0.0, 0.0);
                        Vector3D y = new Vector3D(0.0, length, 0.0);
                        Vector3D z = new Vector3D(0.0, 0.0, length);

                        x *= m;
                        y *= m;
                        z *= m;

                        // Placing the origin with occluded set to false also shows it.
                        m_Origin.SetPosition(pos.X, pos.Y, pos.Z, false);
                        m_XAxis.SetPosition(pos, x);
                        m_YAxis.SetPosition(pos, y);
                        m_ZAxis.SetPosition(pos, z);
                    }
                }
                else
                    this.Hide();
            }
            catch
            {
                this.Hide();
            }
        }
    }
}
