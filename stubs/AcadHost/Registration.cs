// The registry keys an installed AutoCAD Civil 3D 2023 (R24.2, Japanese) writes that the plug-ins read.
// Mono keeps the registry in files; the host writes them at start.
using System;
using Microsoft.Win32;

namespace AcadHost
{
    static class Registration
    {
        public const string Release = "R24.2";
        public const string Product = "ACAD-6100:411";

        public static void Write()
        {
            try
            {
                var location = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\');
                using (var k = Registry.CurrentUser.CreateSubKey(@"Software\Autodesk\AutoCAD")) k.SetValue("CurVer", Release);
                using (var k = Registry.CurrentUser.CreateSubKey(@"Software\Autodesk\AutoCAD\" + Release)) k.SetValue("CurVer", Product);
                using (var k = Registry.CurrentUser.CreateSubKey(@"Software\Autodesk\AutoCAD\" + Release + @"\" + Product + @"\Profiles")) k.SetValue("", "<<C3D_Metric>>");
                using (var k = Registry.LocalMachine.CreateSubKey(@"Software\Autodesk\AutoCAD\" + Release + @"\" + Product))
                {
                    k.SetValue("AcadLocation", location);
                    k.SetValue("ProductName", "Autodesk Civil 3D 2023");
                }
                // The user's support folder (under ROAMABLEROOTPREFIX), as the installation leaves it.
                System.IO.Directory.CreateDirectory(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Support"));
                // The user's desktop, where a file dialog starts when it has no folder of its own.
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop));
            }
            catch (Exception ex) { Console.Error.WriteLine("registry: " + ex.Message); }
        }
    }
}
