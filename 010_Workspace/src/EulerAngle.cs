using System.Linq;
using System.Windows.Media.Media3D;
using System.Xml.Linq;
using Primitive3DSurfaces;

namespace Workspace
{
    /// <summary>
    /// Euler angles as three see-through sectors, one per rotation of Order: about the first
    /// segment's axes, each turned by the rotations before it, at the second segment's origin.
    /// A plain value without segments turns about the global axes at the origin.
    /// </summary>
    public class EulerAngle : Base3D
    {
        private static readonly string[] s_Colours = { "255 0 0", "0 255 0", "0 0 255" };
        private TransparentDisc[] m_Discs = new TransparentDisc[3];
        private double[] m_Angles;
        private string m_Order;

        // <EulerAngle X Y Z Order>: X, Y and Z are the first, second and third angle in degrees.
        public EulerAngle(string name, ref ModelVisual3D v3d, XElement xe) : base(ref v3d, name)
        {
            m_Angles = new[] { ParseDouble(xe.Attribute("X").Value), ParseDouble(xe.Attribute("Y").Value), ParseDouble(xe.Attribute("Z").Value) };
            m_Order = xe.Attribute("Order") != null ? xe.Attribute("Order").Value : "XYZ";
            for (int i = 0; i < 3; i++)
            {
                FlatDisc3D.s_Degrees = m_Angles[i];
                m_Discs[i] = new TransparentDisc(name, s_Colours[m_Order[i] - 'X'], ref v3d);
            }
        }

        public override void Show() { foreach (TransparentDisc d in m_Discs) d.Show(); }
        public override void Hide() { foreach (TransparentDisc d in m_Discs) d.Hide(); }
        public override Point3D GetPosition() { return m_Discs[0].GetPosition(); }

        // Segments are <Segment><Rotation Value="9 numbers, one axis a row"/><Point/><Number/></Segment>.
        public override void UpdateVisual(XElement xe)
        {
            try
            {
                Vector3D[] f = { new Vector3D(1, 0, 0), new Vector3D(0, 1, 0), new Vector3D(0, 0, 1) };
                Point3D c = new Point3D();
                double size = 200.0;
                XElement[] seg = xe.Elements("Segment").ToArray();
                if (seg.Length == 2)
                {
                    string[] m = seg[0].Element("Rotation").Attribute("Value").Value.Split(' ');
                    for (int j = 0; j < 3; j++) f[j] = new Vector3D(ParseDouble(m[3 * j]), ParseDouble(m[3 * j + 1]), ParseDouble(m[3 * j + 2]));
                    c = GetPointFromXML(seg[1].Element("Point"));
                    size = ParseDouble(seg[0].Element("Number").Attribute("Value").Value);
                }
                for (int i = 0; i < 3; i++)
                {
                    int k = m_Order[i] - 'X';
                    // Each sector starts on the next axis round, which the rotation turns first.
                    m_Discs[i].SetPosition(size, size, c, f[k], f[(k + 1) % 3]);
                    Matrix3D r = Matrix3D.Identity;
                    r.Rotate(new Quaternion(f[k], m_Angles[i]));
                    for (int j = 0; j < 3; j++) f[j] = r.Transform(f[j]);
                }
            }
            catch
            {
                Hide();
            }
        }
    }
}
