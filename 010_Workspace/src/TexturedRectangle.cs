/*
 * Shows an image on a flat rectangle in the scene. It loads the bitmap from an absolute path,
 * keeps its height-to-width ratio, and shows the rectangle at construction. SetPosition accepts a
 * height of zero and then derives the height from the width.
 */
using System.Windows.Media.Media3D;
using Primitive3DSurfaces;
using System.Windows.Media;
using System;
using System.Windows.Media.Imaging;
using System.Windows;

namespace Workspace
{
    public class TexturedRectangle : FlatShape3D
    {
        // Create a rectangle textured with the supplied image.
        public TexturedRectangle(string name, string textureImagePath, ref ModelVisual3D v3d) : base(name, "0 0 0", 255, ref v3d)
        {
            // UriKind.Absolute makes a relative path throw here instead of loading.
            BitmapImage image = new BitmapImage(new Uri(textureImagePath, UriKind.Absolute));
            // Height over width; for example, an image 600 wide and 300 high gives 0.5.
            m_AspectRatio = image.Height / image.Width;
            m_Rect.Material = new DiffuseMaterial(new ImageBrush(image));
            Show();
        }

        public override void SetPosition(double width, double height, Point3D center, Vector3D normal)
        {
            // With that 0.5 ratio, SetPosition(1000, 0, …) passes a height of 500, while any
            // non-zero height is used unchanged.
            base.SetPosition(width, (height == 0.0) ? width * m_AspectRatio : height, center, normal);
        }

        Primitive3DSurfaces.Rectangle3D m_Rect = new Rectangle3D();
        public double m_AspectRatio = 1;
        protected override Primitive3D Get3DPrimitive() { return m_Rect; }
   }
}
