/*
 * Builds a proxy assembly from a text template at run time and calls into it by reflection. The
 * static constructor runs once before first use. It rebuilds the proxy DLL beside this assembly
 * when that DLL is missing or older than the template in the executable's folder, then loads it.
 * Loading caches four MethodInfo objects and one proxy instance in static fields. The four public
 * instance methods share these fields, and each one invokes its matching parameterless proxy
 * method.
 */
using System;
using System.Reflection;
using System.IO;
using System.Windows.Forms;

namespace Subassembly
{
	class 擁壁
	{
		/// <summary>
		/// Shared by every instance and assigned only by InitializeMethods.
		/// </summary>
		static object _subassemblyProxy = null;
		static MethodInfo _DrawMethod = null;
		static MethodInfo _GetLogicalNamesMethod = null;
		static MethodInfo _GetInputParametersMethod = null;
		static MethodInfo _GetOutputParametersMethod = null;

		static 擁壁()
		{
			//step 1: get the compiled Proxy DLL
			string curtDir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
			// The proxy sits beside this assembly, but the template is looked up next to the host
			// executable, so the two may be in different folders.
			string proxyFile = Path.Combine(curtDir, "fb97ea71fb034a34a53a4d5cff8842a9_Proxy.dll");

			string mcadAppBaseFolder = Path.GetDirectoryName(Application.ExecutablePath);
			string tplFile = Path.Combine(mcadAppBaseFolder, "ProxyDllTemplate.tpl");

			//proxy DLL need be recompiled if it doesnt exist or if the template is newer
			bool needRecompileProxy = false;
			if (File.Exists(proxyFile))
			{
				if (File.Exists(tplFile))
				{
					DateTime proxyWriteTime = File.GetLastWriteTime(proxyFile);
					DateTime tplWriteTime = File.GetLastWriteTime(tplFile);
					// Example: a proxy written at 10:00 and a template written at 10:05 gives true
					// and forces a rebuild, while equal times keep the existing DLL.
					if (proxyWriteTime < tplWriteTime)
						needRecompileProxy = true;
				}
				else
				{
					needRecompileProxy = false;//tpl doesnt exists, fallback and simply use compiled dll
				}
			}
			else
				needRecompileProxy = true;

			//step 2: generate source codes of Proxy.cs, and compile it to get compiled Proxy DLL
			if(needRecompileProxy)
			{
				string templateCodeStr = File.ReadAllText(tplFile);
				// String.Replace leaves the text unchanged when a placeholder is absent from the
				// template.
				string proxyCodeStr = templateCodeStr.Replace("%SubassemblyClassName_Proxy%", "擁壁");
				proxyCodeStr = proxyCodeStr.Replace("%XamlFileName_Proxy%", "fb97ea71fb034a34a53a4d5cff8842a9");
				proxyCodeStr = proxyCodeStr.Replace("%Version_Proxy%", "13.5.131.0");
				string referenceFile1 = "System.Windows.Forms.dll";
				string referenceFile2 = "Microsoft.CSharp.dll";
				string referenceFile3 = "System.dll";

				// Removes the stale DLL before the compiler writes the new one to the same path.
				if (File.Exists(proxyFile)) File.Delete(proxyFile);

				//comiple the proxy
				CompileCodes(proxyCodeStr, new string[] { referenceFile1, referenceFile2, referenceFile3 }, proxyFile);
			}

			//step3: initialize proxies
			InitializeMethods(proxyFile);
		}

		static void InitializeMethods(string dllFile)
		{
			// Any failure while loading or reflecting is swallowed and leaves the static fields
			// null, so later calls to Draw and the other methods then reach null fields.
			try
			{
				// step 1: load and return the Proxy assembly
				Assembly assembly = Assembly.LoadFrom(dllFile);

				// step 2: create instance of class Subassembly
				Type subassemblyType = assembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.擁壁", true);
				// GetMethod returns null when no public method has this name.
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
		/// 根据源代码，编译单文件DLL
		/// </summary>
		static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
		{
			//prepare compiler settings
			System.CodeDom.Compiler.CompilerParameters compilerParams = new System.CodeDom.Compiler.CompilerParameters(assembliesReferenced, outputDLLPath, true);
			// The third constructor argument above requests debug information, and this line makes
			// the output a library.
			compilerParams.GenerateExecutable = false;

			//compile
			using (Microsoft.CSharp.CSharpCodeProvider codeProvider = new Microsoft.CSharp.CSharpCodeProvider())
			{
				System.CodeDom.Compiler.CompilerResults results = codeProvider.CompileAssemblyFromSource(compilerParams, sourceCodes);
				if (results.Errors.HasErrors)
				{
					// An exception here escapes the static constructor, so the type fails to
					// initialize.
					throw new ApplicationException("Failed to compile assembly from source!" + results.Errors.ToString());
				}
			}
		}

		public void Draw()
		{
			// Passing null as the argument array requires a parameterless proxy method, and any
			// return value is discarded.
			_DrawMethod.Invoke(_subassemblyProxy, null);
		}

		public void GetLogicalNames()
		{
			_GetLogicalNamesMethod.Invoke(_subassemblyProxy, null);
		}

		public void GetOutputParameters()
		{
			// Like Draw, this forwards to the cached proxy method and drops the result.
			_GetOutputParametersMethod.Invoke(_subassemblyProxy, null);
		}

		public void GetInputParameters()
		{
			_GetInputParametersMethod.Invoke(_subassemblyProxy, null);
		}
	}
}
