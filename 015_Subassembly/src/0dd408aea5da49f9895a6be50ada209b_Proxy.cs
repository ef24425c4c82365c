/*
 * Builds a helper library from a text template at run time, loads it, and forwards calls to an
 * instance of a type inside it. The static constructor decides whether the library next to this
 * assembly must be rebuilt, and compiles the template into it if so. It then resolves four methods
 * by reflection and creates one shared instance. The instance wrappers invoke those cached methods
 * on that shared instance, so loading in the static constructor must have succeeded before any
 * wrapper is used.
 */
namespace Subassembly {
    using System;
    using System.IO;
    using System.Reflection;
    using System.CodeDom.Compiler;
    using Microsoft.CSharp;
    using System.Windows.Forms;
    
    internal class 路肩 {
        
        /// <summary>
        /// Single instance of the loaded type, shared by every 路肩 object; the four MethodInfo
        /// fields below are invoked on it.
        /// </summary>
        private static object _subassemblyProxy;
        
        private static MethodInfo _DrawMethod;
        
        private static MethodInfo _GetLogicalNamesMethod;
        
        private static MethodInfo _GetInputParametersMethod;
        
        private static MethodInfo _GetOutputParametersMethod;
        
        static 路肩() {
            _subassemblyProxy = null;
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;
            string executionPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string proxyDllFile = Path.Combine(executionPath, "0dd408aea5da49f9895a6be50ada209b_Proxy.dll");
            string folderPath = Path.GetDirectoryName(Application.ExecutablePath);
            string templateFilePath = Path.Combine(folderPath, "ProxyDllTemplate.tpl");
            // Set to true when the library must be regenerated: either it is missing, or it is
            // older than the template.
            bool isTimeStampCheck = false;
            if ((File.Exists(proxyDllFile) == false)) {
                isTimeStampCheck = true;
            }
            else {
                if ((File.Exists(templateFilePath) == true)) {
                    System.DateTime creationTimeStampOfCodeFile = File.GetLastWriteTime(proxyDllFile);
                    System.DateTime creationTimeStampOfTemplateFile = File.GetLastWriteTime(templateFilePath);
                    // Example: library last written at 10:00 and template at 10:05 gives true, so
                    // the library is deleted and recompiled; equal times keep the existing one.
                    if ((creationTimeStampOfCodeFile < creationTimeStampOfTemplateFile)) {
                        isTimeStampCheck = true;
                    }
                }
                else {
                    // load the existing DLL and return because template file doesn't exist
                    InitializeMethods(proxyDllFile);
                    return;
                }
            }
            if ((isTimeStampCheck == true)) {
                string finalCodes = File.ReadAllText(templateFilePath);
                // Fills the template placeholders with this class name, the file identifier and a
                // fixed version string.
                finalCodes = finalCodes.Replace("%SubassemblyClassName_Proxy%", "路肩");
                finalCodes = finalCodes.Replace("%XamlFileName_Proxy%", "0dd408aea5da49f9895a6be50ada209b");
                finalCodes = finalCodes.Replace("%Version_Proxy%", "13.5.131.0");
                // Despite their names, these three variables hold the file names of the assemblies
                // the generated code is compiled against.
                string version = "System.Windows.Forms.dll";
                string frameWork = "Microsoft.CSharp.dll";
                string any = "System.dll";
                string[] assemblies = new string[] {
                            version,
                            frameWork,
                            any};
                // The old file is removed before compiling so the new output replaces it.
                if (File.Exists(proxyDllFile)) File.Delete(proxyDllFile);
                CompileCodes(finalCodes, assemblies, proxyDllFile);
            }
            InitializeMethods(proxyDllFile);
        }
        
        private static void InitializeMethods(string dllFile) {
            try {
                // Any exception in this block is swallowed, leaving the fields null; a later
                // wrapper call then fails when it dereferences them.
                Assembly a = Assembly.LoadFrom(dllFile);
                // The true argument makes GetType throw when the type is absent, which the catch
                // below absorbs.
                System.Type type = a.GetType("Autodesk.SubassemblyComposer.CivilRuntime.路肩", true);
                _DrawMethod = type.GetMethod("Draw");
                _GetLogicalNamesMethod = type.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = type.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = type.GetMethod("GetOutputParameters");
                _subassemblyProxy = System.Activator.CreateInstance(type);
            }
            catch (System.Exception ) {
            }
        }
        
        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath) {
            // The third argument asks for debug information; setting GenerateExecutable to false
            // produces a library rather than an executable.
            CompilerParameters parameters = new CompilerParameters(assembliesReferenced, outputDLLPath, true);
            parameters.GenerateExecutable = false;
            using (CSharpCodeProvider csc = new CSharpCodeProvider()) {
                CompilerResults compile_results = csc.CompileAssemblyFromSource(parameters, new string[] {
                                sourceCodes});
                // A compile error becomes an exception; raised from the static constructor, it
                // surfaces as a type initialization failure.
                if (compile_results.Errors.HasErrors) {
                    throw new System.ApplicationException(("Failed to compile assembly from source!" + compile_results.Errors.ToString()));
                }
            }
        }
        
        /// <summary>
        /// Calls the loaded Draw with no arguments and discards any return value; the three
        /// wrappers below follow the same pattern.
        /// </summary>
        public void Draw() {
            _DrawMethod.Invoke(_subassemblyProxy, null);
        }
        
        public void GetLogicalNames() {
            _GetLogicalNamesMethod.Invoke(_subassemblyProxy, null);
        }
        
        public void GetOutputParameters() {
            _GetOutputParametersMethod.Invoke(_subassemblyProxy, null);
        }
        
        public void GetInputParameters() {
            _GetInputParametersMethod.Invoke(_subassemblyProxy, null);
        }
    }
}
