/*
 * Builds, caches and loads a generated proxy library for one subassembly, then forwards four
 * parameterless calls to one object created from it. The static constructor decides whether to
 * regenerate the library from a text template beside the host executable and compiles it beside
 * this assembly when needed. It then resolves the method handles and creates the single shared
 * proxy instance. All instances of this class use that static state, so every object calls into
 * the same proxy.
 */
namespace Subassembly
{
    using System;
            
    internal class その他_点指定
    {
        
        /// <summary>
        /// Shared proxy object, created once by the static constructor after the four method
        /// lookups.
        /// </summary>
        private static object _subassemblyProxy;

        /// <summary>
        /// Handles resolved by name from the loaded type; each public instance method invokes one
        /// of them.
        /// </summary>
        private static System.Reflection.MethodInfo _DrawMethod;

        private static System.Reflection.MethodInfo _GetLogicalNamesMethod;

        private static System.Reflection.MethodInfo _GetInputParametersMethod;

        private static System.Reflection.MethodInfo _GetOutputParametersMethod;

        static その他_点指定()
        {
            _subassemblyProxy = null;
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;

            // The compiled library sits in this assembly's folder, while the template is looked up
            // in the host executable's folder, and the two folders can differ.
            string currentFolder = System.IO.Path.GetDirectoryName(
                System.Reflection.Assembly.GetExecutingAssembly().Location);

            string dllFile = System.IO.Path.Combine(currentFolder, "8ba843515e1242feab32fe5ba843d106_Proxy.dll");

            string templateFolder = System.IO.Path.
                GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
            string templateFile = System.IO.Path.Combine(templateFolder, "ProxyDllTemplate.tpl");

            bool shouldCompile = false;

            // The library is rebuilt when it is missing, or when the template was written later
            // than the library, for example when the template was edited after the last compile.
            if (!System.IO.File.Exists(dllFile))
            {
                shouldCompile = true;
            }
            else if(System.IO.File.Exists(templateFile))
            {
                System.DateTime dllFileTime = System.IO.File.GetLastWriteTime(dllFile);
                System.DateTime templateFileTime = System.IO.File.GetLastWriteTime(templateFile);

                if(dllFileTime < templateFileTime)
                    shouldCompile = true;
            }
            else
            {
                // The library exists but the template is missing, so nothing is rebuilt and the
                // existing library is loaded as it is.
                InitializeMethods(dllFile);
                return;
            }

            if(shouldCompile)
            {
                string sourceCodes = System.IO.File.ReadAllText(templateFile);

                // Replace substitutes every occurrence of each placeholder token in the template
                // text literally.
                sourceCodes = sourceCodes.Replace("%SubassemblyClassName_Proxy%", "その他_点指定");

                sourceCodes = sourceCodes.Replace("%XamlFileName_Proxy%", "8ba843515e1242feab32fe5ba843d106");

                sourceCodes = sourceCodes.Replace("%Version_Proxy%", "13.5.131.0");

                string DLL1 = "System.Windows.Forms.dll";

                string DLL2 = "Microsoft.CSharp.dll";

                string DLL3 = "System.dll";

                string[] assembliesReferenced = new string[] {DLL1, DLL2, DLL3};

                // Remove old dll file
                if(System.IO.File.Exists(dllFile))
                    System.IO.File.Delete(dllFile);

                CompileCodes(sourceCodes, assembliesReferenced, dllFile);
            }

            InitializeMethods(dllFile);
        }

        private static void InitializeMethods(string dllFile)
        {
            try
            {
                // The library is loaded by path, and the type lookup passes true so that a missing
                // type throws instead of returning null.
                System.Reflection.Assembly reflectAssembly = System.Reflection.Assembly.LoadFrom(dllFile);

                System.Type reflectType = reflectAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.その他_点指定", true);

                // GetMethod searches public methods by name and returns null when none matches.
                _DrawMethod = reflectType.GetMethod("Draw");

                _GetLogicalNamesMethod = reflectType.GetMethod("GetLogicalNames");

                _GetInputParametersMethod = reflectType.GetMethod("GetInputParameters");

                _GetOutputParametersMethod = reflectType.GetMethod("GetOutputParameters");

                // CreateInstance uses the type's public parameterless constructor.
                _subassemblyProxy = System.Activator.CreateInstance(reflectType);
            }
            catch (Exception)
            {
            }
        }

        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            // The third argument turns on debug information, and GenerateExecutable set to false
            // produces a library rather than an executable.
            System.CodeDom.Compiler.CompilerParameters cp = new System.CodeDom.Compiler.CompilerParameters(
                assembliesReferenced,outputDLLPath, true);

            cp.GenerateExecutable = false;

            using (Microsoft.CSharp.CSharpCodeProvider provider = new Microsoft.CSharp.CSharpCodeProvider())
            {
                System.CodeDom.Compiler.CompilerResults results = provider.CompileAssemblyFromSource(cp, sourceCodes);

                // Only errors abort the build; warnings alone leave HasErrors false.
                if (results.Errors.HasErrors)
                {
                    throw new System.ApplicationException(
                        "Failed to compile assembly from source!" + results.Errors.ToString());
                }
            }
        }

        public void Draw()
        {
            // The null argument array means the proxy method is called with no arguments, and its
            // return value is discarded.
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
    }
}
