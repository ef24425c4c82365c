/*
 * Builds a proxy DLL from a text template on first use of the class, then forwards four
 * parameterless calls to an object in that DLL through reflection. The static constructor decides
 * whether to recompile and compiles if needed. It then loads the assembly and caches the proxy
 * instance and its MethodInfo objects in static fields. Every instance of その他 shares those fields,
 * so all of them call the same proxy object. The runtime runs the static constructor before any
 * instance method, which is the order the forwarding calls depend on.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.CSharp;

namespace Subassembly
{
    class その他
    {
        /// <summary>
        /// The one proxy object that every forwarding method invokes on, created by
        /// InitializeMethods.
        /// </summary>
        static object _subassemblyProxy = null;
        static MethodInfo _DrawMethod = null; 
        static MethodInfo _GetLogicalNamesMethod = null; 
        static MethodInfo _GetInputParametersMethod = null; 
        static MethodInfo _GetOutputParametersMethod = null; 

        static その他()
        {
            string currentFolder = System.IO.Path.GetDirectoryName( Assembly.GetExecutingAssembly().Location ) ;
            string dllFile = System.IO.Path.Combine( currentFolder, "c6dd908e4e234c6caa2a94f4df123fef_Proxy.dll" );

            string exeFolder = System.IO.Path.GetDirectoryName( Application.ExecutablePath );
            string buildFileTemplate = System.IO.Path.Combine( exeFolder, "ProxyDllTemplate.tpl" ) ;

            // A missing DLL forces a compile. Otherwise the DLL is rebuilt only when the template
            // exists and was written later: a DLL written at 09:00 with a template written at
            // 10:00 gives true.
            bool toCompile = false;
            if ( !System.IO.File.Exists( dllFile ) ) 
                toCompile = true;
            else
            {
                if ( System.IO.File.Exists( buildFileTemplate ) )
                {
                    System.DateTime dllLastUpdateTime = System.IO.File.GetLastWriteTime( dllFile ) ;
                    System.DateTime templateLastUpdateTime = System.IO.File.GetLastWriteTime( buildFileTemplate ) ;
                    if ( dllLastUpdateTime < templateLastUpdateTime )
                        toCompile = true;
                }
                else
                    toCompile = false ; // keep the existing DLL file since we could not get the template file
            }
        
            if ( toCompile )
            {
                // Read the content of the build file template with our 3 replacements and build it as a CS file
                string sourceCodes = System.IO.File.ReadAllText( buildFileTemplate ) ;
                sourceCodes = sourceCodes.Replace( "%SubassemblyClassName_Proxy%", "その他" ) ;
                sourceCodes = sourceCodes.Replace( "%XamlFileName_Proxy%", "c6dd908e4e234c6caa2a94f4df123fef" ) ;
                sourceCodes = sourceCodes.Replace( "%Version_Proxy%", "13.4.1358.0" ) ;

                string[] assembliesReferenced = { "System.Windows.Forms.dll", "Microsoft.CSharp.dll", "System.dll" } ;
                // The old DLL is deleted first so the compiler writes a fresh file at the same
                // path.
                if ( System.IO.File.Exists( dllFile ) )
                    System.IO.File.Delete( dllFile ) ;

                CompileCodes( sourceCodes, assembliesReferenced, dllFile ) ;
            }

            // Runs whether or not a compile happened, so an up-to-date DLL is loaded as it stands.
            InitializeMethods( dllFile );
        }

        static void InitializeMethods( string dllFile )
        {
            try
            {
                // The type lookup passes throwOnError true, so a missing type raises an exception
                // here instead of returning null.
                Assembly assembly = Assembly.LoadFrom( dllFile ); 

                // Obtain the custom type from the assembly
                Type t = assembly.GetType( "Autodesk.SubassemblyComposer.CivilRuntime.その他", true);

                _DrawMethod = t.GetMethod( "Draw" ) ;
                _GetLogicalNamesMethod = t.GetMethod( "GetLogicalNames" ) ; 
                _GetInputParametersMethod = t.GetMethod( "GetInputParameters" ) ; 
                _GetOutputParametersMethod = t.GetMethod( "GetOutputParameters" ) ; 

                _subassemblyProxy = Activator.CreateInstance( t ); 
            }
            catch( Exception )
            {
            }
        }

        /// <summary>
        /// Compiles the source into a library at outputDLLPath and throws ApplicationException with
        /// the error text if compilation fails. Thrown from the static constructor, this surfaces
        /// as a TypeInitializationException.
        /// </summary>
        static void CompileCodes( string sourceCodes, string[] assembliesReferenced, string outputDLLPath )
        {
            // Create the managed C# code compiler
            using( CSharpCodeProvider provider = new CSharpCodeProvider() )
            {
                // Setup the code compiler properties
                CompilerParameters compilerParams = new CompilerParameters( assembliesReferenced, outputDLLPath, true );
                compilerParams.GenerateExecutable = false ;

                // Invoke the compiler
                CompilerResults results = provider.CompileAssemblyFromSource( compilerParams, sourceCodes );
                if ( results.Errors.HasErrors ) 
                    throw new System.ApplicationException( "Failed to compile assembly from source!" + results.Errors.ToString() );
            }
        }

        /// <summary>
        /// Calls the proxy's Draw with no arguments and discards any return value.
        /// </summary>
        public void Draw()
        {
            _DrawMethod.Invoke( _subassemblyProxy, null ); 
        }

        public void GetLogicalNames()
        {
            // Same forwarding pattern as Draw, using the cached GetLogicalNames method.
            _GetLogicalNamesMethod.Invoke( _subassemblyProxy, null ); 
        }

        public void GetOutputParameters()
        {
            _GetOutputParametersMethod.Invoke( _subassemblyProxy, null ); 
        }

        public void GetInputParameters()
        {
            _GetInputParametersMethod.Invoke( _subassemblyProxy, null ); 
        }

    }
}
