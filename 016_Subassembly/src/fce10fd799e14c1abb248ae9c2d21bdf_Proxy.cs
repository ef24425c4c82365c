/*
 * Builds a C# library from a text template on first use, loads one type from it by reflection, and
 * forwards four parameterless calls to one shared instance of that type. The static constructor
 * decides whether to rebuild, fills the template placeholders, and compiles the library beside
 * this assembly. It then looks up the four methods and creates the instance. The fields are
 * static, so every object of this class reaches the same loaded instance.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.CodeDom.Compiler;
using Microsoft.CSharp;

namespace Subassembly
{
    internal class 堤防天端
    {
        /// <summary>
        /// Shared by all wrapper calls; it stays null if loading fails.
        /// </summary>
        static object _subassemblyProxy;
        static System.Reflection.MethodInfo _DrawMethod;
        static System.Reflection.MethodInfo _GetLogicalNamesMethod;
        static System.Reflection.MethodInfo _GetInputParametersMethod;
        static System.Reflection.MethodInfo _GetOutputParametersMethod;

        /// <summary>
        /// Runs once before the class is first used, so the check, rebuild and load happen at most
        /// once per application domain.
        /// </summary>
        static 堤防天端()
        {
            _subassemblyProxy = null;
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;

            string currentFolder = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            string dllFile = Path.Combine(currentFolder, "fce10fd799e14c1abb248ae9c2d21bdf_Proxy.dll");
            // The template is looked up beside the running executable, while the library lives
            // beside this assembly, and these folders can differ.
            string tempFile = Path.GetDirectoryName(Application.ExecutablePath);
            tempFile = Path.Combine(tempFile, "ProxyDllTemplate.tpl");
            bool compileCodes = false;
            // The library is rebuilt when it is missing or older than the template. If it exists
            // but the template does not, the existing library is loaded as it is.
            if(!File.Exists(dllFile))
                compileCodes = true;
            else if(File.Exists(tempFile))
            {
                DateTime dllCompiledTime = File.GetLastWriteTime(dllFile);
                DateTime tempLastModifiedTime = File.GetLastWriteTime(tempFile);
                if(dllCompiledTime < tempLastModifiedTime)
                    compileCodes = true;
            }
            else
                compileCodes = false;

            if(compileCodes)
            {
                // The codes to generate the proxy class
                string codes = File.ReadAllText(tempFile);

                // The class name filled in here must match the type name that InitializeMethods
                // looks up, or loading fails.
                codes = codes.Replace("%SubassemblyClassName_Proxy%", "堤防天端");
                codes = codes.Replace("%XamlFileName_Proxy%", "fce10fd799e14c1abb248ae9c2d21bdf");
                codes = codes.Replace("%Version_Proxy%", "13.5.131.0");

            	// The assemblies this proxy class referenced
    	        string winForms = "System.Windows.Forms.dll";
                string csharp = "Microsoft.CSharp.dll";
                string sys = "System.dll";
                string[] assemblyList = {winForms, csharp, sys};

                if(File.Exists(dllFile))
                    File.Delete(dllFile);
                CompileCodes(codes, assemblyList, dllFile);
            }

            InitializeMethods(dllFile);
        }

        /// <summary>
        /// Loads the library from its path and finds the type by full name, where true makes a
        /// missing type throw. It then gets the four public methods and creates one instance. Any
        /// exception is swallowed, so whatever was not set before it stays null.
        /// </summary>
        private static void InitializeMethods(string dllFile)
        {
            try
            {
                System.Reflection.Assembly proxyAssembly = System.Reflection.Assembly.LoadFrom(dllFile);
                Type siType = proxyAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.堤防天端", true);
                _DrawMethod = siType.GetMethod("Draw");
                _GetLogicalNamesMethod = siType.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = siType.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = siType.GetMethod("GetOutputParameters");

                _subassemblyProxy = Activator.CreateInstance(siType);
            }
            catch (System.Exception)
            {
            }
        }

        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            // The third argument asks for debug information; the file written to the output path
            // is what InitializeMethods later loads.
            CompilerParameters cp = new CompilerParameters(assembliesReferenced, outputDLLPath, true);
            cp.GenerateExecutable = false;

            using (CSharpCodeProvider provider = new CSharpCodeProvider())
            {
                CompilerResults cr = provider.CompileAssemblyFromSource(cp, sourceCodes);

                // The exception carries the error list and escapes the static constructor, so the
                // class cannot be initialised.
                if (cr.Errors.HasErrors)
                {
                    throw new ApplicationException("Failed to compile assembly from source!" + cr.Errors.ToString());
                }
            }
        }

        /// <summary>
        /// Invokes the loaded Draw on the shared instance with no arguments; any return value is
        /// discarded.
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

        /// <summary>
        /// Same pattern as Draw: the invoked method's result is not passed back to the caller.
        /// </summary>
        public void GetInputParameters()
        {
            _GetInputParametersMethod.Invoke(_subassemblyProxy, null);
        }
    
    }
}
