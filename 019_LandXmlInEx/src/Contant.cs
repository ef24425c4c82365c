/*
 * Builds sequential cross-section names from one fixed prefix and a shared static counter; the
 * first call returns CrossSect1.
 */
namespace LandXmlInEx
{
    public static class Contant
    {
        public const string DefaultCrossSectsName = "CrossSect";
        public static int nameCounter = 0;

        public static string GetCrossSectsName()
        {
            return DefaultCrossSectsName + (++nameCounter).ToString();
        }
    }
}
