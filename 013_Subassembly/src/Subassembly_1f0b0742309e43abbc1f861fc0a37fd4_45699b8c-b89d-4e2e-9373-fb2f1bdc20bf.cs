/*
 * Builds a proxy assembly from a text template when needed, loads it by reflection and forwards
 * four calls to it. The static constructor runs once before the class is first used. It compiles
 * the template into a DLL when the DLL is missing or older than the template. It then loads the
 * DLL, caches four method handles and one proxy instance in static fields. Every instance method
 * invokes the matching cached method on that single shared proxy. So all instances of this class
 * share one proxy and its state.
 */
using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.CSharp;

namespace Subassembly
{
    internal class 幅員中心
    {
        /// <summary>
        /// Created once by InitializeMethods; it is the target of every forwarded call.
        /// </summary>
        static object _subassemblyProxy;
        static MethodInfo _DrawMethod;
        static MethodInfo _GetLogicalNamesMethod;
        static MethodInfo _GetInputParametersMethod;
        static MethodInfo _GetOutputParametersMethod;

        static 幅員中心()
        {
            _subassemblyProxy = null;
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;

            // The DLL is kept beside this assembly, while the template is looked up beside the
            // host executable, which may be a different folder.
            string currentPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string outputDLLPath = Path.Combine(currentPath, "1f0b0742309e43abbc1f861fc0a37fd4_Proxy.dll");

            string programPath = Path.GetDirectoryName(Application.ExecutablePath);
            string templateClassFilePath = Path.Combine(programPath, "ProxyDllTemplate.tpl");

            bool needCompile = false;
            if (!System.IO.File.Exists(outputDLLPath))
            {
                needCompile = true;
            }
            else
            {
                if(File.Exists(templateClassFilePath))
                {
                    DateTime dllFileModifyTime = System.IO.File.GetLastWriteTime(outputDLLPath);
                    DateTime templateFileModifyTime = System.IO.File.GetLastWriteTime(templateClassFilePath);

                    // Example: a DLL written at 10:00 and a template saved at 10:05 give 10:00 <
                    // 10:05, so the DLL is rebuilt; equal times keep it.
                    if(dllFileModifyTime < templateFileModifyTime)
                        needCompile = true;
                }
                else
                {
                    // A proxy DLL already exists but the template is gone, so the existing DLL
                    // is loaded as it is.
                    InitializeMethods(outputDLLPath);
                    return;
                }
            }

            // Reached when the DLL is missing or stale; if the DLL and template are both missing,
            // ReadAllText throws and the failure surfaces from the static constructor.
            if(needCompile)
            {
                string templateCode = File.ReadAllText(templateClassFilePath);
                // The class-name placeholder must become the same name that InitializeMethods
                // later looks up, or the type search fails.
                string replacedCode = templateCode.Replace("%SubassemblyClassName_Proxy%", "幅員中心");
                replacedCode = replacedCode.Replace("%XamlFileName_Proxy%", "1f0b0742309e43abbc1f861fc0a37fd4");
                replacedCode = replacedCode.Replace("%Version_Proxy%", "13.5.131.0");

                string systemFormDLLFile = "System.Windows.Forms.dll";
                string csharpDLLFile = "Microsoft.CSharp.dll";
                string systemDLLFile = "System.dll";
                string[] dllFileNames = new string[] { systemFormDLLFile, csharpDLLFile, systemDLLFile, };

                // The stale output is removed before compiling so the compiler writes a fresh file
                // at the same path.
                if (File.Exists(outputDLLPath)) File.Delete(outputDLLPath);
                CompileCodes(replacedCode, dllFileNames, outputDLLPath);
            }
            
            InitializeMethods(outputDLLPath);
        }

        private static void InitializeMethods(string dllFile)
        {
            try
            {
                // The true argument to GetType makes a missing type throw; any exception here is
                // discarded, leaving the fields at the nulls set earlier.
                Assembly proxyAssembly = Assembly.LoadFrom(dllFile);

                Type subassemblyProxyClass = proxyAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.幅員中心", true);

                _DrawMethod = subassemblyProxyClass.GetMethod("Draw");
                _GetLogicalNamesMethod = subassemblyProxyClass.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = subassemblyProxyClass.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = subassemblyProxyClass.GetMethod("GetOutputParameters");

                _subassemblyProxy = Activator.CreateInstance(subassemblyProxyClass);
            }
            catch (Exception)
            {
            }
        }

        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            // The third argument asks for debug information; the referenced names are resolved by
            // the compiler.
            CompilerParameters parameters = new CompilerParameters(assembliesReferenced, outputDLLPath, true);
            parameters.GenerateExecutable = false;

            using (CSharpCodeProvider provider = new CSharpCodeProvider())
            {
                CompilerResults results = provider.CompileAssemblyFromSource(parameters, new string[] { sourceCodes });

                // A failed build is raised as an ApplicationException, so InitializeMethods is not
                // reached and no DLL is loaded.
                if (results.Errors.HasErrors)
                {
                    throw new System.ApplicationException("Failed to compile assembly from source!" + results.Errors.ToString());
                }
            }
        }

        /// <summary>
        /// Each forwarder passes no arguments and drops whatever the proxy method returns.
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
    }
}
