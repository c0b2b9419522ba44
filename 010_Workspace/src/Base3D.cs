/*
 * Base3D is the shared base for the scene's items: it keeps a name and the ModelVisual3D that
 * items add themselves to, builds the right item from an XML element in GenerateVisual, and reads
 * invariant-culture numbers and X/Y/Z attributes for subclasses. WithPrimitive3D wraps the single
 * primitive returned by Get3DPrimitive and gives it a colour and a chain of five transforms that
 * subclasses fill in. It shows and hides an item by adding the primitive to, or removing it from,
 * the parent's children.
 */
using System;
using System.Collections.Generic;
using System.Windows.Media.Media3D;
using System.Xml.Linq;
using System.Windows.Controls;
using System.Windows.Media;

namespace Workspace
{
    public abstract class Base3D
    {
        /// <summary>
        /// Radius shared by every Marker built without an explicit radius; the radius-taking Marker
        /// constructor overwrites it, so later default markers copy the last radius used.
        /// </summary>
        protected static double s_LastUsedRadius = 20.0;
        protected string m_Name; 
        protected ModelVisual3D m_Parent;

        public abstract void Show();
        public abstract void Hide();
        public abstract Point3D GetPosition();

        public virtual void UpdateVisual(XElement xe) { }

        /// <summary>
        /// Uses the invariant culture, so "1.5" reads as one and a half under any locale; malformed
        /// text throws FormatException.
        /// </summary>
        protected static double ParseDouble(string s)
        {
            return double.Parse(s, System.Globalization.NumberFormatInfo.InvariantInfo);
        }

        /// <summary>
        /// Picks the item type from the element's local name, so namespace prefixes don't matter;
        /// any other name returns null, which callers must allow for. Only the Angle and EulerAngle
        /// branches read the element here.
        /// </summary>
        public static Base3D GenerateVisual(XElement xe, string name, ref ModelVisual3D v3d)
        {
            if (xe.Name.LocalName == "Line")
                return new Line(name, "255 255 255", ref v3d);
            else if (xe.Name.LocalName == "Segment")
                return new Segment(name, ref v3d);
            else if (xe.Name.LocalName == "Plane")
                return new TransparentRectangle(name, "255 255 255", ref v3d);
            else if (xe.Name.LocalName == "Vector")
                return new Vector(name, "255 255 255", ref v3d);
            else if (xe.Name.LocalName == "Point")
                return new Marker(name, "255 255 255", ref v3d);
            else if (xe.Name.LocalName == "Angle")
            {
                // The Value attribute goes into a static field shared by all FlatDisc3D instances,
                // and is stored before the AngleAroundAxis is built; a missing attribute throws
                // NullReferenceException.
                Primitive3DSurfaces.FlatDisc3D.s_Degrees = ParseDouble(xe.Attribute("Value").Value);
                return new AngleAroundAxis(name, ref v3d);
            }
            else if (xe.Name.LocalName == "EulerAngle")
                return new EulerAngle(name, ref v3d, xe);
            else
                return null;
        }

        protected Base3D(ref ModelVisual3D v3d, string Name)
        {
            m_Parent = v3d;
            m_Name = Name;

        }

        public override string ToString()
        {
            return m_Name;
        }

        /// <summary>
        /// A Base3D equals a string holding its name, so a name can stand in for the item when
        /// comparing; anything else compares by reference.
        /// </summary>
        public override bool Equals(object obj)
        {
            string s = obj as string;
            if (s != null)
            {
                return s == m_Name;
            }
            else
                return (object)this == obj;
        }

        /// <summary>
        /// Requires X, Y and Z attributes: a missing one makes Attribute return null and .Value
        /// throw.
        /// </summary>
        protected Vector3D GetVectorFromXML(XElement xe)
        {
            Vector3D v = new Vector3D();
            v.X = ParseDouble(xe.Attribute("X").Value);
            v.Y = ParseDouble(xe.Attribute("Y").Value);
            v.Z = ParseDouble(xe.Attribute("Z").Value);
            return v;
        }

        protected Point3D GetPointFromXML(XElement xe)
        {
            Point3D p = new Point3D();
            p.X = ParseDouble(xe.Attribute("X").Value);
            p.Y = ParseDouble(xe.Attribute("Y").Value);
            p.Z = ParseDouble(xe.Attribute("Z").Value);
            return p;
        }
    }

    public abstract class WithPrimitive3D : Base3D
    {
        protected SolidColorBrush m_Brush;
        protected Color m_Colour;
        protected abstract Primitive3DSurfaces.Primitive3D Get3DPrimitive();

        protected RotateTransform3D m_PreRot = new RotateTransform3D();
        protected ScaleTransform3D m_Scale = new ScaleTransform3D();
        protected RotateTransform3D m_Rot = new RotateTransform3D();
        protected RotateTransform3D m_PostRot = new RotateTransform3D();
        protected TranslateTransform3D m_Trans = new TranslateTransform3D();

        /// <summary>
        /// The derived class's field initializers run before this constructor body, so
        /// Get3DPrimitive already returns the subclass's primitive here.
        /// </summary>
        protected WithPrimitive3D(ref ModelVisual3D v3d, string Name, string RGBColor, byte Transparency)
            : base(ref v3d, Name)
        {
            m_Parent = v3d;
            m_Name = Name;
            m_Colour = Color.FromRgb(255, 255, 255);
            // The colour text is three bytes separated by single spaces, e.g. "255 0 0" for red;
            // any other part count, including one caused by a double space, leaves white, while a
            // part above 255 or not numeric throws.
            string[] s = RGBColor.Split(new char[] { ' ' });

            if (s.Length == 3)
            {
                m_Colour = Color.FromRgb(                        
                    System.Convert.ToByte(s[0].Trim()),
                    System.Convert.ToByte(s[1].Trim()),
                    System.Convert.ToByte(s[2].Trim()));
            }

            // The group applies its children in the order added: scale, pre-rotation, translation,
            // then the two rotations, so m_Rot and m_PostRot act after the move and subclasses
            // centre them on the translated position.
            Transform3DGroup group = new Transform3DGroup();
            Get3DPrimitive().Transform = group;
            m_Colour.A = Transparency;
            m_Brush = new SolidColorBrush(m_Colour);
            Get3DPrimitive().Material = new DiffuseMaterial(m_Brush);

            group.Children.Add(m_Scale);
            group.Children.Add(m_PreRot);
            group.Children.Add(m_Trans);
            group.Children.Add(m_Rot);
            group.Children.Add(m_PostRot);
        }

        public override Point3D GetPosition()
        {
            return new Point3D(m_Trans.OffsetX, m_Trans.OffsetY, m_Trans.OffsetZ);
        }

        public bool HitTest(ref GeometryModel3D geo)
        {
            return Get3DPrimitive().HitTest(ref geo);
        }

        public void Remove(ref ModelVisual3D v3d)
        {
            v3d.Children.Remove(Get3DPrimitive());
        }

        public void SetColour(byte r, byte g, byte b)
        {
            // The item keeps the transparency it was built with.
            m_Brush.SetValue(SolidColorBrush.ColorProperty, Color.FromArgb(m_Colour.A, r, g, b));
        }

        /// <summary>
        /// The IndexOf checks make Show and Hide repeatable without adding the primitive twice or
        /// removing one that isn't there.
        /// </summary>
        public override void Show()
        {
            if (m_Parent.Children.IndexOf(Get3DPrimitive()) < 0)
                m_Parent.Children.Add(Get3DPrimitive());
        }

        public override void Hide()
        {
            if (m_Parent.Children.IndexOf(Get3DPrimitive()) >= 0)
            {
                m_Parent.Children.Remove(Get3DPrimitive());
            }
        }        
    }
}
