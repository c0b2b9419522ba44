using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace Primitive3DSurfaces
{
    /// <summary>
    /// A visual holding one mesh, built once by the subclass. Double-sided shapes also give their
    /// material to the back faces, so they are drawn and hit from both sides.
    /// </summary>
    public abstract class Primitive3D : ModelVisual3D
    {
        private readonly GeometryModel3D m_Model = new GeometryModel3D();
        private readonly bool m_DoubleSided;

        protected Primitive3D(bool doubleSided)
        {
            m_DoubleSided = doubleSided;
            MeshGeometry3D mesh = new MeshGeometry3D();
            Build(mesh);
            m_Model.Geometry = mesh;
            Content = m_Model;
        }

        protected abstract void Build(MeshGeometry3D mesh);

        public Material Material
        {
            get { return m_Model.Material; }
            set { m_Model.Material = value; if (m_DoubleSided) m_Model.BackMaterial = value; }
        }

        public bool HitTest(ref GeometryModel3D geo) { return geo == m_Model; }

        // Adds the triangles a-b-c and a-c-d, front faces counter-clockwise.
        protected static void Quad(MeshGeometry3D m, Point3D a, Point3D b, Point3D c, Point3D d)
        {
            int i = m.Positions.Count;
            foreach (Point3D p in new[] { a, b, c, d }) m.Positions.Add(p);
            foreach (int k in new[] { 0, 1, 2, 0, 2, 3 }) m.TriangleIndices.Add(i + k);
        }

        // Turns the profile (radius r[i] at height y[i], bottom to top) about the Y axis in n steps,
        // faces outwards.
        protected static void Revolve(MeshGeometry3D m, double[] r, double[] y, int n)
        {
            for (int i = 0; i < r.Length; i++)
                for (int j = 0; j <= n; j++)
                {
                    double a = 2.0 * Math.PI * j / n;
                    m.Positions.Add(new Point3D(r[i] * Math.Cos(a), y[i], r[i] * Math.Sin(a)));
                }
            for (int i = 0; i + 1 < r.Length; i++)
                for (int j = 0; j < n; j++)
                {
                    int p = i * (n + 1) + j, q = p + n + 1;
                    foreach (int k in new[] { p, q, p + 1, q, q + 1, p + 1 }) m.TriangleIndices.Add(k);
                }
        }
    }

    /// <summary>Radius 1 about the origin.</summary>
    public class Sphere3D : Primitive3D
    {
        public Sphere3D() : base(false) { }
        protected override void Build(MeshGeometry3D m)
        {
            const int n = 16;
            double[] r = new double[n + 1], y = new double[n + 1];
            for (int i = 0; i <= n; i++) { r[i] = Math.Sin(Math.PI * i / n); y[i] = -Math.Cos(Math.PI * i / n); }
            Revolve(m, r, y, 2 * n);
        }
    }

    /// <summary>Radius 1, from Y = -1 to Y = 1, open at the ends.</summary>
    public class Cylinder3D : Primitive3D
    {
        public Cylinder3D() : base(false) { }
        protected override void Build(MeshGeometry3D m) { Revolve(m, new[] { 1.0, 1.0 }, new[] { -1.0, 1.0 }, 24); }
    }

    /// <summary>Base of radius 1 at the origin, tip at Y = 2.</summary>
    public class Cone3D : Primitive3D
    {
        public Cone3D() : base(false) { }
        protected override void Build(MeshGeometry3D m) { Revolve(m, new[] { 0.0, 1.0, 0.0 }, new[] { 0.0, 0.0, 2.0 }, 24); }
    }

    /// <summary>
    /// A sector of a disc of diameter 1 in the XY plane, from +X turning s_Degrees towards +Y.
    /// s_Degrees is read when a disc is built.
    /// </summary>
    public class FlatDisc3D : Primitive3D
    {
        public static double s_Degrees = 360.0;
        public FlatDisc3D() : base(true) { }
        protected override void Build(MeshGeometry3D m)
        {
            int n = Math.Max(1, (int)Math.Ceiling(Math.Abs(s_Degrees) / 5.0));
            m.Positions.Add(new Point3D(0, 0, 0));
            for (int k = 0; k <= n; k++)
            {
                double a = s_Degrees * Math.PI / 180.0 * k / n;
                m.Positions.Add(new Point3D(0.5 * Math.Cos(a), 0.5 * Math.Sin(a), 0));
                if (k > 0) foreach (int i in new[] { 0, k, k + 1 }) m.TriangleIndices.Add(i);
            }
        }
    }

    /// <summary>
    /// A square of side 1 about the origin facing +Z. The image's top is at -Y, which is up once
    /// a wall is stood along its normal.
    /// </summary>
    public class Rectangle3D : Primitive3D
    {
        public Rectangle3D() : this(false) { }
        protected Rectangle3D(bool doubleSided) : base(doubleSided) { }
        protected override void Build(MeshGeometry3D m)
        {
            Quad(m, new Point3D(-0.5, -0.5, 0), new Point3D(0.5, -0.5, 0), new Point3D(0.5, 0.5, 0), new Point3D(-0.5, 0.5, 0));
            foreach (Point3D p in m.Positions) m.TextureCoordinates.Add(new Point(0.5 - p.X, 0.5 + p.Y));
        }
    }

    public class DoubleSidedRect3D : Rectangle3D
    {
        public DoubleSidedRect3D() : base(true) { }
    }

    /// <summary>
    /// A unit face in the YZ plane from the origin to (0,1,1), facing +X, for text running along
    /// +Y with its top at +Z.
    /// </summary>
    public class TextBox3D : Primitive3D
    {
        public TextBox3D() : base(true) { }
        protected override void Build(MeshGeometry3D m)
        {
            Quad(m, new Point3D(0, 0, 1), new Point3D(0, 0, 0), new Point3D(0, 1, 0), new Point3D(0, 1, 1));
            foreach (Point3D p in m.Positions) m.TextureCoordinates.Add(new Point(p.Y, 1.0 - p.Z));
        }
    }

    /// <summary>
    /// A cube far larger than any scene, so that a ray from the camera always hits something and
    /// the viewport receives mouse moves on empty background.
    /// </summary>
    public class BigBox : Primitive3D
    {
        public BigBox() : base(true) { }
        protected override void Build(MeshGeometry3D m)
        {
            const double s = 1e7;
            for (int axis = 0; axis < 3; axis++)
                for (int side = -1; side <= 1; side += 2)
                {
                    Func<double, double, Point3D> p = (u, v) => axis == 0 ? new Point3D(side * s, u, v) : axis == 1 ? new Point3D(v, side * s, u) : new Point3D(u, v, side * s);
                    Quad(m, p(-s, -s), p(s, -s), p(s, s), p(-s, s));
                }
        }
    }
}
