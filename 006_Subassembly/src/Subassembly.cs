using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace Subassembly
{
	internal class 軌道敷
	{
	private static Object _subassemblyProxy;
	private static MethodInfo _DrawMethod;
private static MethodInfo _GetLogicalNamesMethod;
private static MethodInfo _GetInputParametersMethod;
private static MethodInfo _GetOutputParametersMethod;

		// That's the setup code that loads the proxies and invokes the actual methods in turn.

		static 軌道敷()
		{
			_subassemblyProxy = null;
			_DrawMethod = null;
_GetLogicalNamesMethod = null;
_GetInputParametersMethod = null;
_GetOutputParametersMethod = null;


			// The proxy sits beside this assembly, while the template is looked up beside the host
			// executable; the two folders can differ.
			string currentPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
			string dllPath = Path.Combine(currentPath, "8a8636dc78b74e48aca08228e0cb6836" + "_Proxy.dll");
			string exePath = Path.GetDirectoryName(Application.ExecutablePath);
			string tplPath = Path.Combine(exePath, "ProxyDllTemplate.tpl");

			// Check if we need to generate and compile a new DLL proxy
			bool compileCodes = false;
			// A missing proxy is always rebuilt, even when the template is missing too;
			// ReadAllText then throws from the static constructor.
			if (!File.Exists(dllPath))
			{
				compileCodes = true;
			}
			else
			{
				// With an existing proxy and no template, the existing proxy is loaded as is.
				if (File.Exists(tplPath))
				{
					DateTime dllTime = File.GetLastWriteTime(dllPath);
					DateTime tplTime = File.GetLastWriteTime(tplPath);
					// Only a template newer than the proxy forces a rebuild; equal timestamps keep
					// the existing DLL.
					if (dllTime < tplTime)
						compileCodes = true;
				}
				else
				{
					// Can't rebuild because the tpl file is not present; load the existing proxy
					InitializeMethods(dllPath);
					return;
				}
			}

			// Compile a new proxy if needed
			if (compileCodes)
			{
				string generatedCodes = File.ReadAllText(tplPath);
				// These placeholders must match the template text exactly; an unmatched one stays
				// in the source and the compile fails.
				generatedCodes = generatedCodes.Replace("%SubassemblyClassName_Proxy%", "軌道敷");
				generatedCodes = generatedCodes.Replace("%XamlFileName_Proxy%", "8a8636dc78b74e48aca08228e0cb6836");
				generatedCodes = generatedCodes.Replace("%Version_Proxy%", "13.5.131.0");

				const String windowsFormsAssembly = "System.Windows.Forms.dll";
				const String microsoftCSharp = "Microsoft.CSharp.dll";
				const String systemAsm = "System.dll";

				string[] referencedAssemblies =
				{
					windowsFormsAssembly,
					microsoftCSharp,
					systemAsm
				};

				// The old proxy is removed first so the compiler writes a fresh file; if it is
				// loaded or locked, Delete throws.
				if (File.Exists(dllPath))
					File.Delete(dllPath);

				// Compile this new Proxy DLL
				CompileCodes(generatedCodes, referencedAssemblies, dllPath);
			}

			// Initialize the Proxy class methods we'll be using
			InitializeMethods(dllPath);
		
		}

		/// <summary>
		///	 Load the newly compiled DLL proxy and retrieve the important methods. 
		///	 We'll call these as the subassembly entry points later.
		/// </summary>
		private static void InitializeMethods(string dllFile)
		{
			try
			{
				// Any load or lookup failure is swallowed, leaving the fields null; callers then
				// fail with NullReferenceException.
				Assembly assembly = Assembly.LoadFrom(dllFile);
				// The type name must match the class the template declares after substitution;
				// true makes a mismatch throw here.
				Type subassemblyType = assembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.軌道敷", true);

				_DrawMethod = subassemblyType.GetMethod("Draw");
				_GetLogicalNamesMethod = subassemblyType.GetMethod("GetLogicalNames");
				_GetInputParametersMethod = subassemblyType.GetMethod("GetInputParameters");
				_GetOutputParametersMethod = subassemblyType.GetMethod("GetOutputParameters");
				_subassemblyProxy = Activator.CreateInstance(subassemblyType);
			}
			catch (Exception)
			{
			}

		}

		/// <summary>
		/// Compiles the passed in codes into an executable file.
		/// </summary>
		/// <param name="sourceCodes">The codes.</param>
		/// <param name="assembliesReferenced">The assemblies referenced</param>
		/// <param name="outputDLLPath">Path to the generated DLL</param>
		private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
		{
			System.CodeDom.Compiler.CompilerParameters compilerParameters = new System.CodeDom.Compiler.CompilerParameters(
				assembliesReferenced,
				outputDLLPath,
				// Leave the generated file, we'll load this assembly later
				true);

			// Set just to generate a DLL.
			compilerParameters.GenerateExecutable = false;

			using (Microsoft.CSharp.CSharpCodeProvider cs = new Microsoft.CSharp.CSharpCodeProvider())
			{
				System.CodeDom.Compiler.CompilerResults results = cs.CompileAssemblyFromSource(compilerParameters, sourceCodes);

				if (results.Errors.HasErrors)
				{
					// Thrown from the static constructor, this surfaces as
					// TypeInitializationException on first use of the class.
					throw new ApplicationException("Failed to compile assembly from source!" + results.Errors.ToString());
				}
			}
		}
		
		/// <summary>
		/// Draw the shape of the subassembly
		/// </summary>
		public void Draw()
		{
			// Every call forwards to the single shared proxy instance; return values are
			// discarded.
			_DrawMethod.Invoke(_subassemblyProxy, null);
		}
		
		/// <summary>
		/// Return the logical names for the subassembly's components
		/// </summary>
		public void GetLogicalNames()
		{
			_GetLogicalNamesMethod.Invoke(_subassemblyProxy, null);
		}
		

		/// <summary>
		/// Return the output parameters.
		/// </summary>
		public void GetOutputParameters()
		{
			_GetOutputParametersMethod.Invoke(_subassemblyProxy, null);
		}
		

		/// <summary>
		/// Return the input parameters.
		/// </summary>
		public void GetInputParameters()
		{
			_GetInputParametersMethod.Invoke(_subassemblyProxy, null);
		}

	}
}
