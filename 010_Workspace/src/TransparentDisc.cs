/*
 * Draws a translucent disc with alpha 192, oriented by a normal and then spun about that normal
 * toward a given direction.
 */
using System;
using System.Windows.Media.Media3D;
using Primitive3DSurfaces;

namespace Workspace
{
    public class TransparentDisc : FlatShape3D
    {
        private FlatDisc3D m_Disc = new FlatDisc3D();
        public TransparentDisc(string name, string colour, ref ModelVisual3D v3d) :
            base(name, colour, 192, ref v3d) { m_PostRot.Rotation = new AxisAngleRotation3D(); }

        public void SetPosition(double width, double height, Point3D center, Vector3D normal, Vector3D direction)
        {
            base.SetPosition(width, height, center, normal);

            // The spin is centred on the disc's centre, after base.SetPosition has tilted and
            // moved it.
            m_PostRot.CenterX = center.X;
            m_PostRot.CenterY = center.Y;
            m_PostRot.CenterZ = center.Z;

            // v is the part of -Z across the normal and w = v × normal; the spin is
            // atan2(direction·v, direction·w) in degrees. For normal (0,1,0), v is (0,0,-1) and w
            // is (1,0,0), so direction (0,0,-1) gives 90.
            Vector3D v = Vector3D.CrossProduct(normal, Vector3D.CrossProduct(new Vector3D(0,0,-1), normal));
            Vector3D w = Vector3D.CrossProduct(v, normal);
            v.Normalize();
            w.Normalize();
            double angle = Math.Atan2(direction.X * v.X + 
                                        direction.Y * v.Y + 
                                        direction.Z * v.Z,
                                      direction.X * w.X + 
                                        direction.Y * w.Y + 
                                        direction.Z * w.Z) * 180.0 / Math.PI;
            m_PostRot.Rotation.SetValue(AxisAngleRotation3D.AxisProperty, normal);
            m_PostRot.Rotation.SetValue(AxisAngleRotation3D.AngleProperty, angle);
        }

        protected override Primitive3DSurfaces.Primitive3D Get3DPrimitive()
        {
            return m_Disc;
        }
    }
}
