namespace AeccCustomDraw.Logic
{
    /// <summary>
    /// Imported with "using static" by the MLIT vertical-geometry band; it holds no member.
    /// </summary>
    public static class CiviView
    {
    }
}
