using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Media.Media3D;
using System.Xml.Linq;
using Primitive3DSurfaces;

namespace Workspace
{
    /// <summary>
    /// A camera of the capture system, drawn as a grey sphere where the calibration beside the
    /// trial places it.
    /// </summary>
    public class ValnebexCamera : WithPrimitive3D
    {
        private Sphere3D m_Sphere = new Sphere3D();
        protected override Primitive3D Get3DPrimitive() { return m_Sphere; }

        public ValnebexCamera(string name, Point3D p, ref ModelVisual3D v3d) : base(ref v3d, name, "128 128 128", 255)
        {
            m_Scale.ScaleX = m_Scale.ScaleY = m_Scale.ScaleZ = 50.0;
            m_Trans.OffsetX = p.X;
            m_Trans.OffsetY = p.Y;
            m_Trans.OffsetZ = p.Z;
            Show();
        }

        /// <summary>
        /// Reads the calibration file named as the trial with the extension .xcp: the POSITION
        /// "x y z" of each Camera element's first KeyFrame. Without that file there are no cameras.
        /// </summary>
        public static ValnebexCamera[] LoadCameras(string trialPath, ref ModelVisual3D v3d)
        {
            List<ValnebexCamera> cameras = new List<ValnebexCamera>();
            string path = string.IsNullOrEmpty(trialPath) ? "" : Path.ChangeExtension(trialPath, ".xcp");
            if (!File.Exists(path)) return cameras.ToArray();
            foreach (XElement c in XDocument.Load(path).Descendants("Camera"))
            {
                XElement k = c.Descendants("KeyFrame").FirstOrDefault();
                if (k == null || k.Attribute("POSITION") == null) continue;
                string[] s = k.Attribute("POSITION").Value.Split(new[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries);
                cameras.Add(new ValnebexCamera("Camera " + (cameras.Count + 1), new Point3D(ParseDouble(s[0]), ParseDouble(s[1]), ParseDouble(s[2])), ref v3d));
            }
            return cameras.ToArray();
        }

        /// <summary>
        /// Min X, Y, Z then max X, Y, Z of the camera positions. With no cameras all six are 0, an
        /// empty box that tells the caller to fall back to its default room.
        /// </summary>
        public static double[] GetBoundingBox(ref ValnebexCamera[] cameras)
        {
            double[] bb = new double[6];
            for (int i = 0; i < cameras.Length; i++)
            {
                Point3D p = cameras[i].GetPosition();
                double[] v = { p.X, p.Y, p.Z };
                for (int a = 0; a < 3; a++)
                {
                    if (i == 0 || v[a] < bb[a]) bb[a] = v[a];
                    if (i == 0 || v[a] > bb[a + 3]) bb[a + 3] = v[a];
                }
            }
            return bb;
        }
    }
}
