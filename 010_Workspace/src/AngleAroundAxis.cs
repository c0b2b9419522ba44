using System;
using System.Linq;
using System.Windows.Media.Media3D;
using System.Xml.Linq;

namespace Workspace
{
    /// <summary>
    /// An angle: both vectors, and a see-through sector FlatDisc3D.s_Degrees wide (set before
    /// construction) at the first vector's start, turning from it about the third vector.
    /// </summary>
    public class AngleAroundAxis : Base3D
    {
        private TransparentDisc m_Disc;
        private Vector m_From;
        private Vector m_To;

        public AngleAroundAxis(string name, ref ModelVisual3D v3d) : base(ref v3d, name)
        {
            m_Disc = new TransparentDisc(name, "255 255 0", ref v3d);
            m_From = new Vector(name, "255 255 0", ref v3d);
            m_To = new Vector(name, "255 255 0", ref v3d);
        }

        public override void Show() { m_Disc.Show(); m_From.Show(); m_To.Show(); }
        public override void Hide() { m_Disc.Hide(); m_From.Hide(); m_To.Hide(); }
        public override Point3D GetPosition() { return m_Disc.GetPosition(); }

        // <Angle Value="degrees"><Vector/><Vector/><Vector/></Angle>: from, to and the axis.
        public override void UpdateVisual(XElement xe)
        {
            XElement[] v = xe.Elements("Vector").ToArray();
            if (v.Length < 3) { Hide(); return; }
            m_From.UpdateVisual(v[0]);
            m_To.UpdateVisual(v[1]);
            Vector3D from = GetVectorFromXML(v[0]);
            XElement xp = v[0].Element("Point");
            // The sector reaches the end of the shorter vector.
            double d = 2.0 * Math.Min(from.Length, GetVectorFromXML(v[1]).Length);
            m_Disc.SetPosition(d, d, xp != null ? GetPointFromXML(xp) : new Point3D(), GetVectorFromXML(v[2]), from);
        }
    }
}
