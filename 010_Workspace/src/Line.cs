using System.Windows.Media.Media3D;
using System.Xml.Linq;

namespace Workspace
{
    /// <summary>
    /// A line through a point along a direction, drawn 2000 long and centred on the point, as
    /// planes are drawn 2000 square.
    /// </summary>
    public class Line : Cylinder
    {
        public Line(string name, string RGBColor, ref ModelVisual3D v3d) : base(name, RGBColor, ref v3d, 3.0) { }

        // <Line><Point X Y Z/><Vector X Y Z/></Line>
        public override void UpdateVisual(XElement xe)
        {
            XElement xp = xe.Element("Point"), xv = xe.Element("Vector");
            if (xp == null || xv == null) { Hide(); return; }
            Vector3D d = GetVectorFromXML(xv);
            d.Normalize();
            SetPosition(GetPointFromXML(xp) - 1000.0 * d, 2000.0 * d);
        }
    }
}
