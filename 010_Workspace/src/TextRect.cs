/*
 * Shows a text label on a TextBox3D primitive, sized to the measured text and turned to point
 * along a given direction.
 */
using System;
using System.Windows.Media.Media3D;
using System.Windows.Media;
using Primitive3DSurfaces;
using System.Windows;
using System.Windows.Controls;

namespace Workspace
{
    public class TextRect : WithPrimitive3D
    {
        private TextBox3D m_TB = new TextBox3D();

        public TextRect(string name, string RGBColor, ref ModelVisual3D v3d) : 
            base(ref v3d, name, RGBColor, 255)
        {
            m_Rot.Rotation = new AxisAngleRotation3D();
            // ScaleZ stays 50 until SetText replaces it with the text height.
            m_Scale.ScaleZ = 50.0;
        }

        /// <summary>
        /// The text is drawn black on the item's colour at size 48 and measured with unlimited
        /// space, so its natural width, times scale, sets ScaleY and its height, times scale, sets
        /// ScaleZ.
        /// </summary>
        public void SetText(string text, double scale)
        {
            TextBlock tb = new TextBlock();
            tb.Foreground = new SolidColorBrush(Color.FromRgb(0, 0, 0));
            tb.Background = new SolidColorBrush(m_Colour);
            tb.FontFamily = new FontFamily("Arial");
            tb.FontSize = 48.0;
            tb.Text = text;
            Size size = new Size(Double.PositiveInfinity, Double.PositiveInfinity);
            tb.Measure(size);
            size = tb.DesiredSize;
            
            m_TB.Material = new DiffuseMaterial(new VisualBrush(tb));
            m_Scale.ScaleY = size.Width * scale;
            m_Scale.ScaleZ = size.Height * scale;
        }

        protected override Primitive3D Get3DPrimitive()
        {
            return m_TB;
        }

        public void SetPosition(Point3D p, Vector3D v)
        {
            m_Trans.OffsetX = p.X;
            m_Trans.OffsetY = p.Y;
            m_Trans.OffsetZ = p.Z;
            v.Normalize();
            // The axis is Y × v and the angle is acos(v.Y), which turns local +Y onto v about the
            // label's position; v (1,0,0) gives axis (0,0,-1) and 90 degrees.
            Vector3D axis = new Vector3D();
            axis.X = v.Z;
            axis.Z = -v.X;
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
