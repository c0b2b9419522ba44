/*
 * Places flat shapes by width, height, centre and orientation, where the orientation is given
 * either as a quaternion or as a surface normal.
 */
using System.Windows.Media.Media3D;

namespace Workspace
{
    public abstract class FlatShape3D : WithPrimitive3D
    {
        public FlatShape3D(string name, string colour, byte transparency, ref ModelVisual3D v3d) :
            base(ref v3d, name, colour, transparency)
        {
            m_PreRot.Rotation = new AxisAngleRotation3D();
            m_Rot.Rotation = new AxisAngleRotation3D();
            this.Show();
        }

        /// <summary>
        /// Replaces the pre-rotation with a quaternion rotation and leaves m_Rot as it was.
        /// </summary>
        public virtual void SetPosition(double width, double height, Point3D center, Quaternion rot)
        {
            m_Scale.ScaleX = width;
            m_Scale.ScaleY = height;
            m_Trans.OffsetX = center.X;
            m_Trans.OffsetY = center.Y;
            m_Trans.OffsetZ = center.Z;
            m_PreRot.Rotation = new QuaternionRotation3D(rot);
        }        

        public virtual void SetPosition(double width, double height, Point3D center, System.Windows.Media.Media3D.Vector3D normal)
        {
            
            // A normal with no X or Y part, such as (0,0,1), skips the spin and keeps the previous
            // pre-rotation.
            if ((normal.X == 0.0) && (normal.Y == 0.0))
            {}
            else
            {
                // Spins local +Y onto the normal's XY direction: for normal (1,0,0) AngleBetween
                // gives 90, negated to -90 because X is positive, and a -90 turn about Z takes
                // (0,1,0) to (1,0,0).
                double turn = Vector3D.AngleBetween(new Vector3D(0.0, 1.0, 0.0), new Vector3D(normal.X, normal.Y, 0.0));
                if (normal.X > 0.0)
                    turn = -turn;
                m_PreRot.Rotation.SetValue(AxisAngleRotation3D.AxisProperty, new Vector3D(0.0, 0.0, 1.0));
                m_PreRot.Rotation.SetValue(AxisAngleRotation3D.AngleProperty, turn);
            }
            
            m_Scale.ScaleX = width;
            m_Scale.ScaleY = height;
            
            m_Trans.OffsetX = center.X;
            m_Trans.OffsetY = center.Y;
            m_Trans.OffsetZ = center.Z;
            // Tilts local +Z onto the normal about Z × normal, centred on the placed centre; for
            // normal (1,0,0) the axis is (0,1,0) and the tilt is 90 degrees.
            Vector3D tiltAxis = Vector3D.CrossProduct(new Vector3D(0.0,0.0,1.0), normal);
            m_Rot.CenterX = center.X;
            m_Rot.CenterY = center.Y;
            m_Rot.CenterZ = center.Z;
            double tilt = Vector3D.AngleBetween(new Vector3D(0.0, 0.0, 1.0), normal);
            m_Rot.Rotation.SetValue(AxisAngleRotation3D.AxisProperty, tiltAxis);
            m_Rot.Rotation.SetValue(AxisAngleRotation3D.AngleProperty, tilt);
        }
    }
}
