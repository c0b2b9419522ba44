using System.Windows.Media.Media3D;
using System.Xml.Linq;

namespace Workspace
{
    /// <summary>
    /// An arrow: a shaft from a start point along a vector, ended by a cone whose tip is at the
    /// vector's end.
    /// </summary>
    public class Vector : Cylinder
    {
        private const double c_HeadRadius = 10.0;
        private ArrowHead m_Head;

        public Vector(string name, string RGBColor, ref ModelVisual3D v3d) : base(name, RGBColor, ref v3d, 4.0)
        {
            m_Head = new ArrowHead(name, RGBColor, ref v3d, c_HeadRadius);
        }

        public new void SetPosition(Point3D p, Vector3D v)
        {
            if (v.Length == 0.0) { Hide(); return; }
            base.SetPosition(p, v);
            Vector3D d = v;
            d.Normalize();
            // The unit cone is two radii long, so its base sits that far back from the tip.
            m_Head.SetPosition(p + v - 2.0 * c_HeadRadius * d, v);
        }

        public override void Show() { base.Show(); m_Head.Show(); }
        public override void Hide() { base.Hide(); m_Head.Hide(); }

        // <Vector X Y Z>, drawn from its reference <Point> child, or from the origin without one.
        public override void UpdateVisual(XElement xe)
        {
            XElement xp = xe.Element("Point");
            SetPosition(xp != null ? GetPointFromXML(xp) : new Point3D(), GetVectorFromXML(xe));
        }
    }
}
