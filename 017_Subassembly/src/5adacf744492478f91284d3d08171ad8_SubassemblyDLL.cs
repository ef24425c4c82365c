using System;
using System.CodeDom.Compiler;
using Microsoft.CSharp;
using System.Reflection;
using System.IO;
using System.Windows.Forms;

namespace Subassembly
{
    internal class 分離帯
    {
        private static object _subassemblyProxy;
        private static MethodInfo _DrawMethod;
        private static MethodInfo _GetLogicalNamesMethod;
        private static MethodInfo _GetInputParametersMethod;
        private static MethodInfo _GetOutputParametersMethod;

        /// <summary>
        /// Runs once per AppDomain before first use. It either leaves the proxy as it is or
        /// rebuilds it from the template, then loads it.
        /// </summary>
        static 分離帯()
        {
            _subassemblyProxy = null;
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;

            #region Get content of the template file, do parameter replacing and compile codes into the proxy dll.

            //Current assembly folder
            string currentPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

            //Proxy file which exists in Subassembly folder
            string proxyDllFile = Path.Combine(currentPath, "5adacf744492478f91284d3d08171ad8_Proxy.dll");

            //Folder where ProxyDLLTemplate.tpl locates.
            string compilerFilesPath = Path.GetDirectoryName(Application.ExecutablePath);

            //Template Text file compiling codes embeded inside.
            string templatePath = Path.Combine(compilerFilesPath, "ProxyDllTemplate.tpl");

            bool needCompile = false;

            if (!File.Exists(proxyDllFile))
            {
                //If proxy dll doesn't exist, then we must compile the proxy.
                needCompile = true;
            }
            else
            {
                // Without a template the existing proxy dll cannot be rebuilt, so it is used as
                // is, whatever its age.
                if (File.Exists(templatePath))
                {
                    //If the template file is newer than the proxy dll, we need to compile.
                    DateTime proxyDllTime = File.GetLastWriteTime(proxyDllFile);
                    DateTime templateFileTime = File.GetLastWriteTime(templatePath);
                    // The proxy is rebuilt only when the template's last write time is strictly
                    // later, so equal timestamps keep the current dll.
                    if (proxyDllTime < templateFileTime)
                        needCompile = true;
                }
                else
                {
                    //Template file does not exist, we just use Proxy Dll to run the sub-assembly.
                    needCompile = false;
                }
            }

            if (needCompile)
            {
                string codesTemplate = File.ReadAllText(templatePath);
                // The placeholders must match the template text exactly. This class name must also
                // match the type name looked up in InitializeMethods.
                string compileCodes = codesTemplate.Replace("%SubassemblyClassName_Proxy%", "分離帯");
                compileCodes = compileCodes.Replace("%XamlFileName_Proxy%", "5adacf744492478f91284d3d08171ad8");
                compileCodes = compileCodes.Replace("%Version_Proxy%", "13.5.131.0");

                //Grab the assemblies referenced
                string windowsForms = "System.Windows.Forms.dll";
                string cSharpCode = "Microsoft.CSharp.dll"; 
                string system="System.dll";
                string[] asesembliesReferenced = { windowsForms, cSharpCode, system };
 
                //If exists the older proxy dll, we need to delete the file first.
                if (File.Exists(proxyDllFile))
                    File.Delete(proxyDllFile);

                //Compile the codes into the proxy dll.
                CompileCodes(compileCodes, asesembliesReferenced, proxyDllFile);
            }

            //Load the proxy dll, and initlaize all the methods of the interface.
            InitializeMethods(proxyDllFile);

            #endregion 
        }

        private static void InitializeMethods(string dllFile)
        {
            // Any load, type lookup or construction failure is swallowed here. The proxy instance
            // and whichever method fields were not yet assigned stay null.
            try
            {
                // LoadFrom keeps the dll loaded for the life of the AppDomain, so later rebuilds
                // within the same process do not replace it.
                Assembly testAssembly = Assembly.LoadFrom(dllFile);

                //Get type of subassembly
                Type typ = testAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.分離帯", true);

                //Get cached methods
                _DrawMethod = typ.GetMethod("Draw");
                _GetLogicalNamesMethod = typ.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = typ.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = typ.GetMethod("GetOutputParameters");

                //Create one instance which will be used to call the methods                
                _subassemblyProxy = Activator.CreateInstance(typ);
            }
            catch (Exception)
            { 
            }
        }

        /// <summary>
        /// The output is written to disk, because the third constructor argument turns debug
        /// information on; it is not kept in memory.
        /// </summary>
        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            //Setup our options

            CompilerParameters options = new CompilerParameters(assembliesReferenced, outputDLLPath, true);
            // Sets the output to a class library (dll) rather than an executable.
            options.GenerateExecutable = false;

            CSharpCodeProvider cSharpProvider = new CSharpCodeProvider();
            CompilerResults results;
            try
            { 
                results = cSharpProvider.CompileAssemblyFromSource(options, sourceCodes);

                // Warnings alone do not stop the build; only errors raise an exception. The
                // exception is not caught in this class, so it propagates out of the static
                // constructor.
                if (results.Errors.HasErrors)
                {
                    throw new ApplicationException("Failed to compile assembly from source!"
                                                   + results.Errors.ToString());
                }
            }
            finally
            {
                if (cSharpProvider != null) cSharpProvider.Dispose();
            }
        }

        #region Subassemblies implementation

        /// <summary>
        /// Each wrapper forwards to the single shared proxy instance with no arguments. It relies
        /// on the static constructor having loaded the proxy and found the method.
        /// </summary>
        public void Draw()
        {
            _DrawMethod.Invoke(_subassemblyProxy, null);
        }

        public void GetLogicalNames()
        {
            _GetLogicalNamesMethod.Invoke(_subassemblyProxy, null);
        }

        public void GetOutputParameters()
        {
            _GetOutputParametersMethod.Invoke(_subassemblyProxy, null);
        }

        public void GetInputParameters()
        {
            _GetInputParametersMethod.Invoke(_subassemblyProxy, null);
        }

        #endregion 
    }
}
