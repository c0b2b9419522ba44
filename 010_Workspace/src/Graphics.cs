using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media.Media3D;
using DataProviderLib;
using Primitive3DSurfaces;
using VSKLibrary;
using System.IO;
using Microsoft.Win32;
using System.Windows;

namespace Workspace
{
    public struct Directories
    {
        static public string Valnebex      = "Valnebex";
        static public string Nexus      = "Nexus";
        static public string Models     = "ModelTemplates";
    }

    public struct Filters
    {
        static public string Models     = "Valnebex Model Files|*.vsk;*.vst";
    }

    public struct Extensions
    {
        static public string VSK        = ".VSK";
    }

    public struct RegKeys
    {
        // Specify only the LOCAL_MACHINE, CURRENT_USER ... settings.
        static public string PROECLIPSE     = @"HKEY_CURRENT_USER\Software\dornevo\ProEclipse";

        // The value of this key is the pointer to the folder to show files from for any file operation.
        static public string CurrentFolder  = @"CurrentFolder";
    }

    // Every subject has a set of markers, constructed from the specified model file.
    public class Subject
    {
        /// <summary>
        /// Markers come from the subject's VSK file next to the data. If that gives none, they come
        /// from the provider's trajectories.
        /// </summary>
        public Subject(DataProviderLib.DataProvider dp, int index, ref ModelVisual3D v3d, bool bShowVSKMarkers, bool bIsUndefinedSubject)
        {
            m_MyIndex       = index;
            m_AvgPos[0]     = m_AvgPos[1]   = m_AvgPos[2]   = 0;
            m_rParentModelVisual            = v3d;

            if(!bIsUndefinedSubject && !String.IsNullOrEmpty(dp.Path))
            {
                // Construct the VSK File path.
                string modelPath    = Path.Combine(dp.PathFolder, dp.GetSubjectName(m_MyIndex));
                // The subject name becomes the file name with a .VSK extension, in the data
                // folder.
                modelPath           = Path.ChangeExtension(modelPath, Extensions.VSK);
                // Any failure reading the model is swallowed, and the trajectory fallback below
                // takes over.
                try
                {
                    // Attempt to construct a marker for each marker in the VSK file.
                    VSKFile fmodel       = new VSKFile(modelPath);
                    for(int i=0;i<fmodel.GetMarkerCount();i++)
                    { 
                        VSKMarker vm     = fmodel.GetMarker(i);
                        // Unnamed markers are skipped, so sticks that refer to them find no end
                        // and are left out.
                        if(vm.Name != "")
                        {
                            m_MarkerList.Add(new Marker(vm.Name, vm.ColourString, vm.Radius, ref v3d));
                            if(bShowVSKMarkers)
                            { 
                                Point3D p = vm.GlobalPositionWithZOffset;
                                // With bShowVSKMarkers set, markers and sticks start at the
                                // model's own positions until real frames arrive.
                                m_MarkerList.Last().NewFrameAvailable(p.X, p.Y, p.Z, false);
                            }
                        }
                    }
                    for(int i=0;i<fmodel.GetStickCount();i++)
                    { 
                        VSKStick vs     = fmodel.GetStick(i);
                        // Sticks are matched to markers by name. A stick with either end missing
                        // is dropped.
                        Marker m1       = m_MarkerList.Find(m => m.ToString() == vs.Marker1);
                        Marker m2       = m_MarkerList.Find(m => m.ToString() == vs.Marker2);
                        if(m1 != null && m2 != null)
                        { 
                            m_StickList.Add(new Stick(ref m1, ref m2, vs.ColourString, ref v3d));
                            if(bShowVSKMarkers)
                                m_StickList.Last().NewFrameAvailable();
                        }
                    }
                }
                catch
                { 
                    // A model read in part is dropped, so that the fallback below takes over.
                    m_MarkerList.ForEach(m => m.Hide());
                    m_StickList.ForEach(s => s.Hide());
                    m_MarkerList.Clear();
                    m_StickList.Clear();
                }
            }
            // Also reached when the model is missing or fails to load.
            if(m_MarkerList.Count() == 0)
            {
                for(int i=0;i<dp.TrajectoryCount;i++)
                if( dp.TrajectoryBelongsToSubject(i, m_MyIndex) &&
                    dp.GetTrajectoryUnit(i) == "mm"){
                    m_MarkerList.Add(new Marker(dp.GetTrajectoryName(i), bIsUndefinedSubject ? "255 255 255" : "255 255 0", 12.5, ref v3d)); 
                }
            }
        }

        // Called to make explicit that the provided marker is not part of this subject in the model file.
        public void AddUnattachedMarker(string Label, ref ModelVisual3D v3d) { m_MarkerList.Add(new Marker(Label, "255 255 255", 12.5, ref v3d)); }
        public bool HasMarker(string Label) { return m_MarkerList.Find(m => m.ToString() == Label) != null; }

        // Use this opportunity to detect if the 3D primitive which represents a marker has been hit.
        // Returns null if this subject has no such primitive.
        public Base3D GetPrimitiveFromGeo(ref GeometryModel3D geo)
        {
            foreach (Marker m in m_MarkerList)                  if (m.HitTest(ref geo))     return m;
            return null;
        }

        public bool AllMarkersPresent(ref string[] labels, ref double[] x, ref double[] y, ref double[] z, ref bool[] o)
        {
            for(int t=0;t<labels.Length;t++)
            {
                string[] split = labels[t].Split(':');
                // Labels may carry a "Subject:" prefix, and only the part after the first colon is
                // matched.
                string label = split.Length > 1 ? split[1] : split[0];
                // The check fails on the first of this subject's markers whose flag in o is set.
                if(m_MarkerList.Find(m => m.ToString() == label) != null && o[t])
                    return false;
            }
            return true;
        }

        // The return value tells the plugin whether the subject should query the data provider for each track,
        // or if this has already been done by the PlugIn first.
        public bool NewFrameAvailable(DataProviderLib.DataProvider dp, int frameNumber)
        {
            // The average is reset every frame, and only markers that are visible and have a
            // position count towards it.
            m_AvgPos[0] = m_AvgPos[1] = m_AvgPos[2] = 0.0;
            int avgPosCount = 0;
            
            {   for(int t=0;t<dp.TrajectoryCount;t++)
                {
                    var split = dp.GetTrajectoryName(t).Split(':');
                    var label = split.Length > 1 ? split[1] : split[0];
                    Marker m = m_MarkerList.Find(mm => mm.ToString() == label);
                    if (m != null)
                    {
                        TrajectoryPoint point = dp.GetTrajectoryPoint(t, frameNumber);
                        m.NewFrameAvailable(point.X, point.Y, point.Z, !point.Valid);
                        if (!m.m_bOccluded && m.m_LastPosition != null)
                        {
                            m_AvgPos[0] += m.m_LastPosition[0];
                            m_AvgPos[1] += m.m_LastPosition[1];
                            m_AvgPos[2] += m.m_LastPosition[2];
                            avgPosCount++;
                        }
                    }
                }
            }
            // With no visible markers the average stays at the origin.
            if (avgPosCount > 0)
            {
                m_AvgPos[0] /= avgPosCount;
                m_AvgPos[1] /= avgPosCount;
                m_AvgPos[2] /= avgPosCount;
            }
            // Sticks are updated after all markers, so they use this frame's positions.
            foreach (Stick s in m_StickList)                s.NewFrameAvailable();
            return true;
        }

        public List<Marker>                             m_MarkerList    = new List<Marker>();
        public List<Stick>                              m_StickList     = new List<Stick>();

        int                                             m_MyIndex       = 0;
        public double[]                                 m_AvgPos        = new double[3];

        ModelVisual3D                                   m_rParentModelVisual;
    }
}
