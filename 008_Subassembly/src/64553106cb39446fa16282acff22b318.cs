/*
 * Builds or reuses a proxy library beside the running assembly, then forwards four calls to a type
 * in it by reflection. The static constructor regenerates the library from a text template when
 * the library is missing or older than the template. It fills three placeholders and compiles the
 * result with CompileCodes; otherwise it loads what is already on disk. InitializeMethods then
 * resolves the four methods and keeps one shared proxy instance in static fields used by every
 * instance. Because this runs in the static constructor, it happens once, before any forwarding
 * method is called.
 */
using System;
using System.IO;
using System.Reflection;

namespace Subassembly
{
    class 側帯
    {
      /// <summary>
      /// Single proxy instance shared by all instances of the class; it stays null until
      /// InitializeMethods succeeds.
      /// </summary>
      static object _subassemblyProxy;

      static MethodInfo _DrawMethod;
      static MethodInfo _GetLogicalNamesMethod;
      static MethodInfo _GetInputParametersMethod;
      static MethodInfo _GetOutputParametersMethod;

      static 側帯()
      {
            _subassemblyProxy = null;
              
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;

            // The proxy library is placed next to this assembly, while the template is read from
            // the host executable's folder, so the two may sit in different directories.
            var sourceCodePath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            string tempFile = Path.Combine(sourceCodePath,"64553106cb39446fa16282acff22b318_Proxy.dll");

            var templatePath = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
            var tempTemplateFile = Path.Combine(templatePath, "ProxyDllTemplate.tpl");

            // There are four cases. With no library, it is rebuilt. With a library and a newer
            // template, it is rebuilt. With a library and an older or same-age template, it is
            // reused. With a library and no template, it is loaded as is.
            bool bNew = false;
            if(!File.Exists(tempFile)) //Not already there
            {
				bNew = true;
            }
            else if(File.Exists(tempTemplateFile))
            {
                var dateDLL = File.GetLastWriteTime(tempFile);
                var dateTemplate = File.GetLastWriteTime(tempTemplateFile);

                // The comparison is strict, so with equal timestamps the existing library is kept.
                if(dateDLL < dateTemplate)
                    bNew = true;
            }
            else
            {
                //We don't have the template so just load the existing library
                InitializeMethods(tempFile);
                return;
            }
      
            if(bNew == true)
            {
                var strTemplate = File.ReadAllText(tempTemplateFile);
                // string.Replace substitutes every occurrence of each placeholder, not just the
                // first.
                string strProxyCode = strTemplate.Replace("%SubassemblyClassName_Proxy%","側帯");
                strProxyCode = strProxyCode.Replace("%XamlFileName_Proxy%","64553106cb39446fa16282acff22b318");
                strProxyCode = strProxyCode.Replace("%Version_Proxy%","13.5.131.0");
      
                var winformsAssemblyReference = "System.Windows.Forms.dll";
                var cSharpAssemblyReference = "Microsoft.CSharp.dll";
                var systemAssemblyReference = "System.dll";

                //Remove the .dll file if it is there
                if(File.Exists(tempFile))
                    File.Delete(tempFile);
            
                //Going to compile and make a new dll
                CompileCodes(strProxyCode,
                new string[] { winformsAssemblyReference,
                                cSharpAssemblyReference,
                                systemAssemblyReference},
                tempFile);
            }

            // Reached after a rebuild, or when the existing library is at least as new as the
            // template.
            InitializeMethods(tempFile);
      }
      
      static void InitializeMethods(string dllFile)
      {
        // Any exception from loading, type lookup or instantiation is swallowed, so fields not yet
        // assigned stay null.
        try
        {
            var proxyAssembly = System.Reflection.Assembly.LoadFrom(dllFile);
            // Passing true makes a missing type throw rather than return null, which sends control
            // to the catch.
            var proxyClass = proxyAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.側帯",true);

            // Lookup is by name alone, so an overloaded method name would throw
            // AmbiguousMatchException and end initialization.
            _DrawMethod = proxyClass.GetMethod("Draw");
            _GetLogicalNamesMethod = proxyClass.GetMethod("GetLogicalNames");
            _GetInputParametersMethod = proxyClass.GetMethod("GetInputParameters");
            _GetOutputParametersMethod = proxyClass.GetMethod("GetOutputParameters");
        
            //Now create an instance and hold onto it
            _subassemblyProxy = System.Activator.CreateInstance(proxyClass);
        }
        catch(Exception)
        {   
        }
      }

      static void CompileCodes(
      string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
      {
        // The third argument requests debug information; with GenerateExecutable false, the output
        // is a library written to outputDLLPath.
        var compilerParams = 
            new System.CodeDom.Compiler.CompilerParameters(assembliesReferenced,
            outputDLLPath, true);
        compilerParams.GenerateExecutable = false;
            using(var codeProvider = 
                          new Microsoft.CSharp.CSharpCodeProvider())
                    {
                        var compilerResults = 
                            codeProvider.CompileAssemblyFromSource(compilerParams, sourceCodes);
                        // Warnings alone do not stop the build; only errors raise an exception,
                        // which propagates out of the static constructor.
                        if(compilerResults.Errors.HasErrors)
                        {
                            throw new ApplicationException(
             "Failed to compile assembly from source!" + 
             compilerResults.Errors.ToString());
                        }
                        
                    }
      }
      
          /// <summary>
          /// Each forwarder invokes the matching proxy method on the shared instance with no
          /// arguments and discards any return value.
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
