/*
 * Shows a double-sided, partly transparent rectangle (alpha 192) that callers move by passing an
 * XML element. UpdateVisual reads a Point child as the centre and a Vector child as the normal,
 * then places a fixed-size rectangle there. If either child is missing, the rectangle is hidden
 * instead.
 */
using System.Windows.Media.Media3D;
using Primitive3DSurfaces;
using System;
using System.Xml.Linq;

namespace Workspace
{
    public class TransparentRectangle : FlatShape3D
    {
        public TransparentRectangle(string name, string colour, ref ModelVisual3D v3d) : base(name, colour, 192, ref v3d) { }

        // Update point and normal, assuming a structure of the type
        // <Object\>
        //   <Point X="0.0" Y="0.0" Z="0.0" />
        //   <Vector X="0.0" Y="0.0" Z="1.0" />
        // </Object>.
        public override void UpdateVisual(XElement xe)
        {
            XElement   point = xe.Element(XName.Get("Point"));
            XElement normal  = xe.Element(XName.Get("Vector"));
            // Only the absence of a Point or Vector child leads to hiding; their X, Y and Z
            // attributes are read without a null check.
            if (point != null && normal != null)
            {
                // The normal is passed on as read from the XML and is not normalised here.
                Vector3D n = new Vector3D(
                    ParseDouble(normal.Attribute(XName.Get("X")).Value),
                    ParseDouble(normal.Attribute(XName.Get("Y")).Value),
                    ParseDouble(normal.Attribute(XName.Get("Z")).Value));

                Point3D p = new Point3D(
                    ParseDouble(point.Attribute( XName.Get("X")).Value),
                    ParseDouble(point.Attribute( XName.Get("Y")).Value),
                    ParseDouble(point.Attribute( XName.Get("Z")).Value));

                // Width and height are always 2000 each, so the rectangle's size never comes from
                // the XML.
                SetPosition(2000, 2000, p, n);
            }
            else Hide();
        }
        Primitive3DSurfaces.DoubleSidedRect3D m_Rect = new DoubleSidedRect3D();
        protected override Primitive3D Get3DPrimitive() { return m_Rect; }
   }
}
