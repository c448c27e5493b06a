// Stand-in for the CAD program's add-in tools library: writes an embedded bitmap to a file for the host.
namespace SolidWorksTools.File
{
    using System.IO;
    using System.Reflection;

    public class BitmapHandler
    {
        /// <summary>Writes the named embedded resource of the assembly to a file in the temp folder and returns its path.</summary>
        public string CreateFileFromResourceBitmap(string resourceName, Assembly assembly)
        {
            string path = Path.Combine(Path.GetTempPath(), resourceName);
            using (Stream resource = assembly.GetManifestResourceStream(resourceName))
            using (FileStream file = System.IO.File.Create(path))
                resource.CopyTo(file);
            return path;
        }
    }
}
