// The namespaces AcrxEntryPoint.BandDraw.cs imports; no member of theirs is used.
namespace AeccCustomDraw.DataIo.SettingsIO
{
    internal static class SettingsIO { }
}

namespace AeccCustomDraw.Common.CADAPI
{
    internal static class CADAPI { }
}

namespace AeccCustomDraw.Common.CivilAPI
{
    internal static class CivilAPI { }
}
