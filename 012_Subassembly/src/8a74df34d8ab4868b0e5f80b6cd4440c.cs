namespace Subassembly
{
    /// <summary>
    /// Uses one shared proxy instance for every instance of this class.
    /// </summary>
    internal class 車道
    {
        private static object _subassemblyProxy = null;

        private static System.Reflection.MethodInfo _DrawMethod = null;

        private static System.Reflection.MethodInfo _GetLogicalNamesMethod = null;

        private static System.Reflection.MethodInfo _GetInputParametersMethod = null;

        private static System.Reflection.MethodInfo _GetOutputParametersMethod = null;

        /// <summary>
        /// Static CTOR. Generate and compile Proxy dll.
        /// </summary>
        static 車道()
        {
            var thisAssemblyPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            var proxyDLLFile = System.IO.Path.Combine(thisAssemblyPath, "8a74df34d8ab4868b0e5f80b6cd4440c_Proxy.dll");
            // The template is looked up beside the host executable, while the proxy is written
            // beside this assembly; the two folders can differ.
            var proxyTemplateDLLFile = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
            proxyTemplateDLLFile = System.IO.Path.Combine(proxyTemplateDLLFile, "ProxyDllTemplate.tpl");

            // Check if we must generate the proxy dll. Please assume that we must NOT, by initial value below.
            var needRegenerateProxy = false;

            // If we don't find the proxy dll: must generate
            if (!System.IO.File.Exists(proxyDLLFile)) needRegenerateProxy = true;
            else
            {
                // If we can't find the proxyTemplateDLLFile: we can't generate the proxy dll then
                if (!System.IO.File.Exists(proxyTemplateDLLFile))
                {
                    // The proxy exists but cannot be rebuilt, so the existing proxy is loaded as it is.
                    InitializeMethods(proxyDLLFile);
                    return;
                }

                var proxyTime = System.IO.File.GetLastWriteTime(proxyDLLFile);
                var templateTime = System.IO.File.GetLastWriteTime(proxyTemplateDLLFile);

                // Check the last write time of proxyTemplateDLLFile. Regenerate if the proxy dll is older than the template file
                if(proxyTime < templateTime) needRegenerateProxy = true;
            }

            // When the proxy is missing, the template is read without an existence check, so a
            // missing template makes ReadAllText throw from the static constructor and the type
            // becomes unusable.
            if (needRegenerateProxy)
            {
                var theSourceCode = System.IO.File.ReadAllText(proxyTemplateDLLFile);
                theSourceCode = theSourceCode.Replace("%SubassemblyClassName_Proxy%", "車道");
                theSourceCode = theSourceCode.Replace("%XamlFileName_Proxy%", "8a74df34d8ab4868b0e5f80b6cd4440c");
                theSourceCode = theSourceCode.Replace("%Version_Proxy%", "13.5.131.0");

                // Get the current subassembly assembly references, which are used in the subassemble, 
                // and should be used in the project template.
                var assembliesToReference = new string[]
                {
                "System.Windows.Forms.dll",
                "Microsoft.CSharp.dll",
                "System.dll",
                };


                // Delete the current proxy dll file, and create a new one.
                if (System.IO.File.Exists(proxyDLLFile)) System.IO.File.Delete(proxyDLLFile);
                // A compile error throws ApplicationException here, after the old proxy has
                // already been deleted, so the next load finds no proxy and regenerates.
                CompileCodes(theSourceCode, assembliesToReference, proxyDLLFile);
            }

            InitializeMethods(proxyDLLFile);
        }

        private static void InitializeMethods(string dllFile)
        {
            // Any load, lookup or construction failure is swallowed; a missing method leaves its
            // field null and only surfaces when that method is called.
            try
            {
                var theAssembly = System.Reflection.Assembly.LoadFrom(dllFile);
                // The type name must match the namespace and the class name substituted into the
                // template; throwOnError turns a mismatch into an exception caught below.
                var theClassType = theAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.車道", true);
                _DrawMethod = theClassType.GetMethod("Draw");
                _GetLogicalNamesMethod = theClassType.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = theClassType.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = theClassType.GetMethod("GetOutputParameters");


                _subassemblyProxy = System.Activator.CreateInstance(theClassType);
            }
            catch (System.Exception)
            {
            }
        }

        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            // The third argument true makes the compiler emit a debug information file alongside
            // the dll.
            var params1 = new System.CodeDom.Compiler.CompilerParameters(assembliesReferenced, outputDLLPath, true);
            params1.GenerateExecutable = false;

            using (var provider = new Microsoft.CSharp.CSharpCodeProvider())
            {
                var results = provider.CompileAssemblyFromSource(params1, sourceCodes);
    
                if (results.Errors.HasErrors)
                {
                    throw new System.ApplicationException("Failed to compile assembly from source!" + results.Errors.ToString());
                }
            }
        }

        /// <summary>
        /// Forwarding calls pass no arguments, so the proxy methods must take none.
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
