/*
 * Deep-copies an object by writing it with DataContractSerializer to a memory stream, rewinding,
 * and reading back a new instance, so T must be serializable by it.
 */
using System.IO;
using System.Runtime.Serialization;

namespace LandXmlInEx
{
    public static class ObjectExtension
    {
        public static T DeepClone<T>(this T src)
        {
            using (var stream = new MemoryStream())
            {
                var serializer = new DataContractSerializer(typeof(T));
                serializer.WriteObject(stream, src);
                stream.Seek(0, SeekOrigin.Begin);
                return (T)serializer.ReadObject(stream);
            }
        }
    }
}
