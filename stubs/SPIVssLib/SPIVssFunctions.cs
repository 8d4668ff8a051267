// Stand-in for the VSS snapshot libraries SPIVssLib_* (SPIVssLib.SPIVssFunctions). There is no Volume
// Shadow Copy service here: a "snapshot" is the volume itself. Each live snapshot is named by the volume
// path followed by ".\" n times, the same folder under a name of its own (n is the lowest number no live
// snapshot holds), so snapshots stay apart; RelSnapshot frees the number.
using System.Collections.Generic;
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
            return VolumePath + string.Concat(Enumerable.Repeat(".\\", m_Number));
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
