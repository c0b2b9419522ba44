/*
 * Draws a cylinder between two points by scaling, rotating and translating a Cylinder3D primitive
 * through the base class's transforms. The constructor fixes the radius in X and Z. SetPosition
 * places the cylinder, sets its length and direction from a start point and a vector, and makes it
 * visible.
 */
using System.Windows.Media.Media3D;
using Primitive3DSurfaces;

namespace Workspace
{
    public class Cylinder : WithPrimitive3D
    {
        public Cylinder(string name, string RGBColor, ref ModelVisual3D v3d, double radius) : base(ref v3d, name, RGBColor, 255)
        {
            // SetPosition writes Axis and Angle through AxisAngleRotation3D properties, so the
            // rotation has to be of that type before it is first called.
            m_Rot.Rotation = new AxisAngleRotation3D();
            m_Scale.ScaleX = radius;
            m_Scale.ScaleZ = radius;
        }
        Cylinder3D m_Cylinder = new Cylinder3D();
        protected override Primitive3D Get3DPrimitive() { return m_Cylinder; }

        // Point & vector direction define line, with length proportional to magnitude of vector.
        public void SetPosition(Point3D p, Vector3D v)
        {
            // The centre is the midpoint p + v/2, and the Y scale is half the vector's length.
            m_Trans.OffsetX = p.X + v.X / 2;
            m_Trans.OffsetY = p.Y + v.Y / 2;
            m_Trans.OffsetZ = p.Z + v.Z / 2;
            m_Scale.ScaleY = v.Length / 2;
            v.Normalize();
            
            var rotAxis = new System.Windows.Media.Media3D.Vector3D();
            // The axis (v.Z, 0, -v.X) is the cross product of +Y and v, and acos(v.Y) is the angle
            // between them, so the rotation turns Y onto v. For example, v = (0,0,10) gives centre
            // p+(0,0,5), ScaleY 5, axis (1,0,0) and 90°.
            rotAxis.X = v.Z;
            rotAxis.Z = -v.X;

            var rotRadians = System.Math.Acos(v.Y);
            var rotAngleDeg = rotRadians * 180.0 / System.Math.PI;
            // The rotation pivots about the cylinder's centre, the same point as the translation.
            m_Rot.CenterX = m_Trans.OffsetX;
            m_Rot.CenterY = m_Trans.OffsetY;
            m_Rot.CenterZ = m_Trans.OffsetZ;
            m_Rot.Rotation.SetValue(AxisAngleRotation3D.AxisProperty, rotAxis);
            m_Rot.Rotation.SetValue(AxisAngleRotation3D.AngleProperty, rotAngleDeg);
            
            Show();
        }
   }
}
