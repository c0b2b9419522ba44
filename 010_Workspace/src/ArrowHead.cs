using System;
using System.Windows.Media.Media3D;
using Primitive3DSurfaces;

namespace Workspace
{
    /// <summary>
    /// A cone sized uniformly by radius, used as an arrowhead.
    /// </summary>
    public class ArrowHead : WithPrimitive3D
    {
        private Cone3D m_Cone = new Cone3D();

        public ArrowHead(string name, string RGBColor, ref ModelVisual3D v3d, double radius) :
            base(ref v3d, name, RGBColor, 255)
        {
            m_Rot.Rotation = new AxisAngleRotation3D();
            m_Scale.ScaleX = radius;
            m_Scale.ScaleY = radius;
            m_Scale.ScaleZ = radius;
        }

        protected override Primitive3D Get3DPrimitive()
        {
            return m_Cone;
        }

        /// <summary>
        /// The cone's Y axis is aimed along v, the same way TextRect does it. A zero v leaves the
        /// axis undefined; a v along Y gives a zero axis, so X is used for the half turn to -Y.
        /// </summary>
        public void SetPosition(Point3D p, Vector3D v)
        {
            m_Trans.OffsetX = p.X;
            m_Trans.OffsetY = p.Y;
            m_Trans.OffsetZ = p.Z;
            v.Normalize();
            Vector3D axis = new Vector3D();
            axis.X = v.Z;
            axis.Z = -v.X;
            if (axis.X == 0.0 && axis.Z == 0.0) axis.X = 1.0;
            double angle = Math.Acos(v.Y) * 180.0 / Math.PI;
            m_Rot.CenterX = m_Trans.OffsetX;
            m_Rot.CenterY = m_Trans.OffsetY;
            m_Rot.CenterZ = m_Trans.OffsetZ;
            m_Rot.Rotation.SetValue(AxisAngleRotation3D.AxisProperty, axis);
            m_Rot.Rotation.SetValue(AxisAngleRotation3D.AngleProperty, angle);
            this.Show();
        }
    }
}
