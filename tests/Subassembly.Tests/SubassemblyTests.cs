/*
 * Runs the subassembly command in a separate mono process of the host built from a scripted input
 * file, then checks its standard output and the proxy DLL it leaves on disk. Each test instance
 * gets its own temporary root, which holds a host folder and a subassembly folder. The constructor
 * fills the host folder before any Run, and Dispose deletes the root afterwards. The tests cover
 * building the proxy on first use, reusing or rebuilding it according to file times, failing on a
 * template that does not compile, and loading an existing proxy when the template is gone.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;

namespace Subassembly.Tests
{
    /// <summary>Each run is a fresh host process, as each Civil 3D session loads the subassembly afresh: the host
    /// folder holds the host and its ProxyDllTemplate.tpl, the subassembly folder the subassembly's DLL.</summary>
    public class SubassemblyTests : IDisposable
    {
        /// <summary>
        /// The folder of the test binaries, from which the template, the host and the subassembly
        /// DLLs are copied.
        /// </summary>
        static readonly string bin = Path.GetDirectoryName(typeof(SubassemblyTests).Assembly.Location);
        /// <summary>
        /// A new GUID per test instance keeps the file-time and deletion tests from touching
        /// another test's proxy.
        /// </summary>
        readonly string root = Path.Combine(Path.GetTempPath(), "sa-" + Guid.NewGuid().ToString("N"));
        string HostDir => Path.Combine(root, "host");
        string SaDir => Path.Combine(root, "sa");
        string Template => Path.Combine(HostDir, "ProxyDllTemplate.tpl");

        public SubassemblyTests()
        {
            Directory.CreateDirectory(HostDir); Directory.CreateDirectory(SaDir);
            File.Copy(Path.Combine(bin, "ProxyDllTemplate.tpl"), Template);
            // Only the host and whichever of its references exist in the build folder are copied,
            // so the child process finds them beside AcadHost.exe.
            CopyWithReferences(typeof(AcadHost.Host).Assembly);
        }
        /// <summary>The host and the assemblies it needs from the build folder.</summary>
        void CopyWithReferences(System.Reflection.Assembly a)
        {
            var target = Path.Combine(HostDir, Path.GetFileName(a.Location));
            // Returning when the target already exists also ends the recursion when assemblies
            // refer to each other.
            if (File.Exists(target)) return;
            File.Copy(a.Location, target);
            foreach (var r in a.GetReferencedAssemblies())
                if (File.Exists(Path.Combine(bin, r.Name + ".dll"))) CopyWithReferences(System.Reflection.Assembly.LoadFrom(Path.Combine(bin, r.Name + ".dll")));
        }
        /// <summary>
        /// The root is removed without failing the test if a file is still held open.
        /// </summary>
        public void Dispose() { try { Directory.Delete(root, true); } catch (IOException) { } }

        string Run(string dll, string cls)
        {
            // The DLL is copied only once, so a proxy compiled beside it on an earlier run stays
            // in place for the next run.
            if (!File.Exists(Path.Combine(SaDir, dll))) File.Copy(Path.Combine(bin, dll), Path.Combine(SaDir, dll));
            var script = Path.Combine(root, "script.txt");
            // The script answers the command's prompts in order: the DLL path, the class name,
            // then "120,3.5,45" and a blank line; it is written without a BOM.
            File.WriteAllText(script, "SUBASSEMBLY\n" + Path.Combine(SaDir, dll) + "\n" + cls + "\n120,3.5,45\n\n", new UTF8Encoding(false));
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(HostDir, "AcadHost.exe") + "\" --script \"" + script + "\"")
            { UseShellExecute = false, RedirectStandardOutput = true, StandardOutputEncoding = Encoding.UTF8 };
            using (var p = Process.Start(psi))
            {
                // Standard output is read to the end before WaitForExit, so a full output pipe
                // cannot block the child while the test waits.
                var output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        static void AssertReached(string output, string cls, string id, string version = "13.5.131.0")
        {
            // Each of the four entry points must report the subassembly's id and the expected
            // runtime version, so every one is forwarded through the proxy.
            foreach (var entry in new[] { "GetLogicalNames of", "GetInputParameters of", "GetOutputParameters of", "Draw" })
                Assert.Contains(entry + " " + id + ".xaml (Composer runtime " + version + ")", output);
            // The draw call must reach station 120.000 for the named class, matching the 120 in
            // the script.
            Assert.Contains("at station 120.000 (" + cls + ")", output);
        }

        [Fact]
        public void FirstUseCompilesTheProxyBesideTheSubassemblyAndForwardsEachEntryPoint()
        {
            var output = Run("Subassembly.dll", "軌道敷");
            AssertReached(output, "軌道敷", "8a8636dc78b74e48aca08228e0cb6836");
            // The proxy is compiled into the subassembly folder, not the host folder.
            Assert.True(File.Exists(Path.Combine(SaDir, "8a8636dc78b74e48aca08228e0cb6836_Proxy.dll")));
            Assert.False(File.Exists(Path.Combine(HostDir, "8a8636dc78b74e48aca08228e0cb6836_Proxy.dll")));
        }

        [Fact]
        public void ProxyNewerThanTheTemplateIsReusedAndANewerTemplateRebuildsIt()
        {
            var proxy = Path.Combine(SaDir, "8a8636dc78b74e48aca08228e0cb6836_Proxy.dll");
            Run("Subassembly.dll", "軌道敷");
            // With the template two hours old and the proxy one hour old, the proxy is newer, so
            // it must be reused with its write time unchanged.
            File.SetLastWriteTime(Template, DateTime.Now.AddHours(-2));
            var built = DateTime.Now.AddHours(-1);
            File.SetLastWriteTime(proxy, built);
            AssertReached(Run("Subassembly.dll", "軌道敷"), "軌道敷", "8a8636dc78b74e48aca08228e0cb6836");
            Assert.Equal(built, File.GetLastWriteTime(proxy));

            // Once the template is newer than the proxy, the next run must rebuild the proxy,
            // giving it a fresh write time.
            File.SetLastWriteTime(Template, DateTime.Now.AddMinutes(-30));
            AssertReached(Run("Subassembly.dll", "軌道敷"), "軌道敷", "8a8636dc78b74e48aca08228e0cb6836");
            Assert.True(File.GetLastWriteTime(proxy) > DateTime.Now.AddMinutes(-5));
        }

        [Fact]
        public void TemplateThatDoesNotCompileRaisesTheCompileErrorOnFirstUse()
        {
            // The template has an unclosed parameter list, so compiling it fails.
            File.WriteAllText(Template, "namespace Autodesk.SubassemblyComposer.CivilRuntime { public class %SubassemblyClassName_Proxy% { void Draw( } }");
            var output = Run("Subassembly.dll", "軌道敷");
            Assert.Contains("TypeInitializationException", output);
            Assert.Contains("Failed to compile assembly from source!", output);
            // No entry point is reached and no proxy file is left behind after the failed compile.
            Assert.DoesNotContain("Draw 8a8636dc78b74e48aca08228e0cb6836", output);
            Assert.False(File.Exists(Path.Combine(SaDir, "8a8636dc78b74e48aca08228e0cb6836_Proxy.dll")));
        }

        [Theory]
        [InlineData("c6dd908e4e234c6caa2a94f4df123fef.dll", "その他", "c6dd908e4e234c6caa2a94f4df123fef", "13.4.1358.0")]
        [InlineData("64553106cb39446fa16282acff22b318.dll", "側帯", "64553106cb39446fa16282acff22b318", "13.5.131.0")]
        [InlineData("8ba843515e1242feab32fe5ba843d106.dll", "その他_点指定", "8ba843515e1242feab32fe5ba843d106", "13.5.131.0")]
        [InlineData("8a74df34d8ab4868b0e5f80b6cd4440c.dll", "車道", "8a74df34d8ab4868b0e5f80b6cd4440c", "13.5.131.0")]
        [InlineData("Subassembly_1f0b0742309e43abbc1f861fc0a37fd4_45699b8c-b89d-4e2e-9373-fb2f1bdc20bf.dll", "幅員中心", "1f0b0742309e43abbc1f861fc0a37fd4", "13.5.131.0")]
        [InlineData("0dd408aea5da49f9895a6be50ada209b.dll", "路肩", "0dd408aea5da49f9895a6be50ada209b", "13.5.131.0")]
        [InlineData("fce10fd799e14c1abb248ae9c2d21bdf.dll", "堤防天端", "fce10fd799e14c1abb248ae9c2d21bdf", "13.5.131.0")]
        [InlineData("5adacf744492478f91284d3d08171ad8_SubassemblyDLL.dll", "分離帯", "5adacf744492478f91284d3d08171ad8", "13.5.131.0")]
        [InlineData("fb97ea71fb034a34a53a4d5cff8842a9.dll", "擁壁", "fb97ea71fb034a34a53a4d5cff8842a9", "13.5.131.0")]
        public void EntryPointsReachTheirOwnProxy(string dll, string cls, string id, string version)
        {
            // Each subassembly DLL gets its proxy named after its own id, whatever the DLL's file
            // name.
            AssertReached(Run(dll, cls), cls, id, version);
            Assert.True(File.Exists(Path.Combine(SaDir, id + "_Proxy.dll")));
        }

        [Theory]
        [InlineData("Subassembly.dll", "軌道敷", "8a8636dc78b74e48aca08228e0cb6836", "13.5.131.0")]
        [InlineData("c6dd908e4e234c6caa2a94f4df123fef.dll", "その他", "c6dd908e4e234c6caa2a94f4df123fef", "13.4.1358.0")]
        [InlineData("64553106cb39446fa16282acff22b318.dll", "側帯", "64553106cb39446fa16282acff22b318", "13.5.131.0")]
        [InlineData("8ba843515e1242feab32fe5ba843d106.dll", "その他_点指定", "8ba843515e1242feab32fe5ba843d106", "13.5.131.0")]
        [InlineData("8a74df34d8ab4868b0e5f80b6cd4440c.dll", "車道", "8a74df34d8ab4868b0e5f80b6cd4440c", "13.5.131.0")]
        [InlineData("Subassembly_1f0b0742309e43abbc1f861fc0a37fd4_45699b8c-b89d-4e2e-9373-fb2f1bdc20bf.dll", "幅員中心", "1f0b0742309e43abbc1f861fc0a37fd4", "13.5.131.0")]
        [InlineData("0dd408aea5da49f9895a6be50ada209b.dll", "路肩", "0dd408aea5da49f9895a6be50ada209b", "13.5.131.0")]
        [InlineData("fce10fd799e14c1abb248ae9c2d21bdf.dll", "堤防天端", "fce10fd799e14c1abb248ae9c2d21bdf", "13.5.131.0")]
        [InlineData("5adacf744492478f91284d3d08171ad8_SubassemblyDLL.dll", "分離帯", "5adacf744492478f91284d3d08171ad8", "13.5.131.0")]
        [InlineData("fb97ea71fb034a34a53a4d5cff8842a9.dll", "擁壁", "fb97ea71fb034a34a53a4d5cff8842a9", "13.5.131.0")]
        public void ExistingProxyWithoutTheTemplateIsLoadedAsItIs(string dll, string cls, string id, string version)
        {
            var proxy = Path.Combine(SaDir, id + "_Proxy.dll");
            Run(dll, cls);
            // With the template deleted after the first run, the second run must load the existing
            // proxy without rebuilding it.
            File.Delete(Template);
            var built = File.GetLastWriteTime(proxy);
            AssertReached(Run(dll, cls), cls, id, version);
            Assert.Equal(built, File.GetLastWriteTime(proxy));
        }
    }
}
