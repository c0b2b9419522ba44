/*
 * Draws a force plate as a grey rectangle fitted to four corners, plus a cylinder showing the
 * measured force. The constructor derives the plate's centre, size and axes once. For each frame,
 * NewFrameAvailable uses those axes to rotate the force and moment, find where the force acts, and
 * then stretch and aim the cylinder.
 */
using System;
using System.Windows.Media.Media3D;
using Primitive3DSurfaces;

namespace Workspace
{
    public class Forceplate : WithPrimitive3D
    {
        private TransparentRectangle m_Plate;
        private Cylinder3D m_ForceVector = new Cylinder3D();
        private Vector3D m_PlateOffset;
        private MatrixTransform3D m_PlateRotation;
        private Cone3D m_ForceVectorHat = new Cone3D();
        private Point3D m_Origin;

        public Forceplate(string RGBColor, ref ModelVisual3D v3d, float[,] Corners, float[] Origin) :
            base(ref v3d, "ForcePlate", RGBColor, 255)
        {
            m_Plate = new TransparentRectangle("Plate", "192 192 192", ref v3d);
            m_Origin = new Point3D(Origin[0], Origin[1], Origin[2]);

            Vector3D p1 = new Vector3D(Corners[0, 0], Corners[0, 1], Corners[0, 2]);
            Vector3D p2 = new Vector3D(Corners[1, 0], Corners[1, 1], Corners[1, 2]);
            Vector3D p3 = new Vector3D(Corners[2, 0], Corners[2, 1], Corners[2, 2]);
            Vector3D p4 = new Vector3D(Corners[3, 0], Corners[3, 1], Corners[3, 2]);
            // p1 is taken to share edges with p4 and p2; with corners (1,1,0), (-1,1,0),
            // (-1,-1,0), (1,-1,0) the centre is the origin, vector1 (1,0,0) and vector2 (0,1,0),
            // giving width and length 2.
            Vector3D Center = (p1 + p2 + p3 + p4) / 4.0;
            Vector3D vector1 = ((p4 + p1) / 2.0) - Center;
            Vector3D vector2 = ((p1 + p2) / 2.0) - Center;
            double width = vector1.Length * 2.0;
            double length = vector2.Length * 2.0;
            // up is normal to the plate, and vector1 is rebuilt as vector2 × up so the three axes
            // stay at right angles even when the corners are not an exact rectangle; the example
            // gives up (0,0,1) and the identity matrix.
            Vector3D up = Vector3D.CrossProduct(vector1, vector2);
            vector1 = Vector3D.CrossProduct(vector2, up);
            vector1.Normalize();
            vector2.Normalize();
            up.Normalize();

            // The columns are vector1, vector2 and up, so Transform returns the input's dot
            // products with those three axes.
            m_PlateRotation = new MatrixTransform3D(new Matrix3D(
                vector1.X, vector2.X, up.X, 0.0,
                vector1.Y, vector2.Y, up.Y, 0.0,
                vector1.Z, vector2.Z, up.Z, 0.0,
                0.0, 0.0, 0.0, 1.0));

            m_PlateOffset = Center;
            m_Plate.SetPosition(width, length,
                new Point3D(0.0, 0.0, 0.0) + m_PlateOffset,
                    MatrixToQuaternionWXYZ(m_PlateRotation.Matrix));

            m_Scale.ScaleX = 5.0;
            m_Scale.ScaleZ = 5.0;

            m_Rot.Rotation = new AxisAngleRotation3D();
        }

        /// <summary>
        /// Takes the square root of whichever is largest, the trace or one diagonal term, so S
        /// stays away from zero; the identity has trace 3, giving S 2, w 1 and x, y, z 0.
        /// </summary>
        public static Quaternion MatrixToQuaternionWXYZ(Matrix3D M)
        {
            double x, y, z, w;
            if ((M.M11 + M.M22 + M.M33) > 0)
            {
                // Check the diagonal 
                double S = Math.Sqrt(1.0 + (M.M11) + (M.M22) + (M.M33));
                double Divisor = 0.5 / S;
                w = 0.5 * S;
                x = Divisor * (M.M32 - M.M23);
                y = Divisor * (M.M13 - M.M31);
                z = Divisor * (M.M21 - M.M12);
            }
            else if ((M.M11 > M.M22) && (M.M11 > M.M33))
            {
                double S = Math.Sqrt(1.0 + (M.M11) - (M.M22) - (M.M33));
                double Divisor = 0.5 / S;
                w = (M.M32 - M.M23) * Divisor;
                x = 0.5 * S;
                y = (M.M12 + M.M21) * Divisor;
                z = (M.M13 + M.M31) * Divisor;
            }
            else if (M.M22 > M.M33)
            {
                double S = Math.Sqrt(1.0 + (M.M22) - (M.M11) - (M.M33));
                double Divisor = 0.5 / S;
                w = (M.M13 - M.M31) * Divisor;
                x = (M.M12 + M.M21) * Divisor;
                y = 0.5 * S;
                z = (M.M23 + M.M32) * Divisor;
            }
            else
            {
                double S = Math.Sqrt(1.0 + (M.M33) - (M.M11) - (M.M22));
                double Divisor = 0.5 / S;
                w = (M.M21 - M.M12) * Divisor;
                x = (M.M13 + M.M31) * Divisor;
                y = (M.M23 + M.M32) * Divisor;
                z = 0.5 * S;
            }
            return new Quaternion(x, y, z, w);
        }

        protected override Primitive3D Get3DPrimitive()
        {
            return m_ForceVector;
        }

        public void NewFrameAvailable(double[] FV)
        {
            if (m_Parent.Children.IndexOf(m_ForceVector) < 0)
                m_Parent.Children.Add(m_ForceVector);

            // FV holds force in entries 0-2 and moment in 3-5; a zero vertical input collapses the
            // cylinder to zero length instead of dividing by the vertical force.
            if (FV[2] != 0.0)
            {
                double zm = m_Origin.Z;
                Vector3D force = new Vector3D(FV[0], FV[1], FV[2]);
                Vector3D moment = new Vector3D(FV[3], FV[4], FV[5]);
                force = m_PlateRotation.Transform(force);
                moment = m_PlateRotation.Transform(moment);
                force = -force;
                moment = -moment;
                // Shifts the moment by the origin's Z offset times the force before the point of
                // action is found.
                moment.X += zm * force.Y;
                moment.Y -= zm * force.X;
                // Worked example with the identity matrix, origin Z 0 and FV (0,0,100,10,0,0):
                // force becomes (0,0,-100) and moment (-10,0,0), so start lies 0.1 along Y from
                // the plate centre.
                Point3D start = new Point3D(m_PlateOffset.X - moment.Y / force.Z,
                    m_PlateOffset.Y + moment.X / force.Z, m_PlateOffset.Z);
                Point3D end = new Point3D(start.X - force.X, start.Y - force.Y, start.Z - force.Z);


                // The cylinder is centred halfway between start and end and scaled along Y by half
                // the force length, which is 50 in the example.
                m_Scale.ScaleY = force.Length / 2.0;
                m_Trans.OffsetX = (start.X + end.X) / 2.0;
                m_Trans.OffsetY = (start.Y + end.Y) / 2.0;
                m_Trans.OffsetZ = (start.Z + end.Z) / 2.0;
                force.Normalize();
                // Axis (-f.Z, 0, f.X) with angle acos(-f.Y) turns local -Y onto the force
                // direction, about the cylinder's midpoint.
                Vector3D axis = new Vector3D(0.0, 0.0, 0.0);
                axis.X = -force.Z;
                axis.Z = force.X;
                double angle = Math.Acos(-force.Y) * 180.0 / Math.PI;
                m_Rot.CenterX = m_Trans.OffsetX;
                m_Rot.CenterY = m_Trans.OffsetY;
                m_Rot.CenterZ = m_Trans.OffsetZ;
                m_Rot.Rotation.SetValue(AxisAngleRotation3D.AxisProperty, axis);
                m_Rot.Rotation.SetValue(AxisAngleRotation3D.AngleProperty, angle);
            }
            else
            {
                m_Scale.ScaleY = 0.0;
            }
        }
    }
}
