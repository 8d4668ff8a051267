// Stand-in for the VSS snapshot libraries SPIVssLib_* (SPIVssLib.SPIVssFunctions). There is no Volume
// Shadow Copy service here: a "snapshot" is the volume itself. Each live snapshot is named by the volume
// path followed by ".\" n times, the same folder under a name of its own (n is the lowest number no live
// snapshot holds), so snapshots stay apart; RelSnapshot frees the number. The service hands the volume
// path upper-cased (as Windows allows): a rooted path of this machine is given back in the case its
// folders have on disk, so that the snapshot reaches the volume's files.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

[assembly: AssemblyVersion("6.0.4.0")]

namespace SPIVssLib
{
    public class SPIVssFunctions : SPIVssLibInterface.ISPIVssLib
    {
        private static readonly HashSet<int> Live = new HashSet<int>();
        private int m_Number;

        public void Initialize(SPICommonLib.SPICommon cSPI) { }

        public string DoSnapShot(string VolumePath, ref SPICommonLib.SPIException Excp)
        {
            lock (Live)
            {
                RelSnapshot();
                int n = 1;
                while (Live.Contains(n)) n++;
                Live.Add(n);
                m_Number = n;
            }
            return OnDisk(VolumePath) + string.Concat(Enumerable.Repeat(".\\", m_Number));
        }

        // "/DATA/SHARE\" as "/data/Share\" when those folders exist; any other path as it is given.
        private static string OnDisk(string VolumePath)
        {
            string[] Names = VolumePath.Split('/', '\\');
            if (Names.Length < 2 || Names[0] != "") return VolumePath;
            string Folder = "/";
            foreach (string Name in Names.Skip(1).Where(n => n != ""))
            {
                string Found = Directory.Exists(Path.Combine(Folder, Name)) ? Path.Combine(Folder, Name)
                    : Directory.GetDirectories(Folder).FirstOrDefault(d => string.Equals(Path.GetFileName(d), Name, StringComparison.OrdinalIgnoreCase));
                if (Found == null) return VolumePath;
                Folder = Found;
            }
            return Folder.TrimEnd('/') + VolumePath.Substring(VolumePath.TrimEnd('/', '\\').Length);
        }

        public void RelSnapshot()
        {
            lock (Live)
            {
                Live.Remove(m_Number);
                m_Number = 0;
            }
        }
    }
}
