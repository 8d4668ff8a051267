// Stand-in for the interface of the VSS snapshot libraries SPIVssLib_*: what SPIVssSvc calls on the
// SPIVssLib.SPIVssFunctions class it creates from the library it loads.
namespace SPIVssLibInterface
{
    public interface ISPIVssLib
    {
        void Initialize(SPICommonLib.SPICommon cSPI);

        /// <summary>Makes a snapshot of the volume ("X:\" or a mount folder ending in "\") and
        /// returns its path; on failure the volume path itself, with the reason in Excp.</summary>
        string DoSnapShot(string VolumePath, ref SPICommonLib.SPIException Excp);

        /// <summary>Releases the snapshot this instance made.</summary>
        void RelSnapshot();
    }
}
