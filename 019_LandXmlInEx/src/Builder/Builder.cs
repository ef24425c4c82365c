/*
 * Gives each derived builder one shared instance, created with the type, and a helper reading XML
 * attribute text; also declares a struct of superelevation fields.
 */
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DataShortcuts;
using Autodesk.Civil.Land;
using Autodesk.Civil.Settings;
using Autodesk.Civil.Settings.SettingsAmbient;
using System.Xml.Linq;

namespace LandXmlInEx.Builder
{
    public abstract class Builder<T> where T : Builder<T>,new()
    {
        private static readonly T _instance = new T();
        public static T Instance => _instance;

        /// <summary>
        /// Returns an empty string for null; any other argument must be an XAttribute, or the cast
        /// throws.
        /// </summary>
        internal string getValue(object obj)
        {
            if (obj == null)
            {
                return "";
            }
            return ((XAttribute)obj).Value;
        }
    }


    public struct SuperElevationItem
    {
        public string Grp;
        public string Station;
        public string Desc;
        public double LeftOutsideSlode;
        public double RightOutsideSlode;
    }
}
