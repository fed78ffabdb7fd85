using Unity;
using Lorvivex.LicenseManagementSystem.Misc;

namespace Lorvivex.LicenseManagementSystem.Misc.Main
{
    /// <summary>
    /// The container of the Misc library: maps each of its interfaces to its class.
    /// </summary>
    public static class MiscIoC
    {
        public static readonly IUnityContainer Container = new UnityContainer()
            .RegisterType<ISysInfoExtractor, SysInfoExtractor>()
            .RegisterType<IHashCalculator, HashCalculator>()
            .RegisterType<IOfficeInfoExtractor, OfficeInfoExtractor>()
            .RegisterType<ILicenseFile, LicenseFile>()
            .RegisterType<ISerializer, Serializer>();
    }
}
