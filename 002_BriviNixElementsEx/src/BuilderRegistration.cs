/*
 * Loads a companion assembly that sits in the same folder as this one, finds a registration type
 * in it by name, and calls that type's static IDERegister method through reflection with a
 * hashtable of registration settings. A missing file, type or method on that path ends in the
 * single catch handler below.
 */
using System;
using System.Collections;
using System.Text;
using System.IO;
using System.Reflection;

namespace BriviNix.ElementsEx 
{
	public class BuilderRegistration
	{		
		public static void IDERegister()
		{
			try
			{
				string codebase = Assembly.GetExecutingAssembly().CodeBase;
		
				// remove the file:/// if it's there
				if (codebase.StartsWith("file:///"))
					codebase = codebase.Replace("file:///",string.Empty);
			
				// The companion assembly is looked up beside this assembly, so both must be
				// deployed in the same folder.
				string aboutAssemblyPath = Path.Combine(Path.GetDirectoryName(codebase),"ElementsBDSAbout.dll");
				Assembly aboutAssembly = Assembly.LoadFrom(aboutAssemblyPath);
				if (aboutAssembly != null)
				{
					Type builderRegType = aboutAssembly.GetType("BriviNix.ElementsBDSAbout.BuilderRegistration");
					if(builderRegType != null)
					{
						// GetMethod with only a name throws AmbiguousMatchException if the method
						// is overloaded, which also lands in the catch.
						MethodInfo regMethod = builderRegType.GetMethod("IDERegister");
						if(regMethod != null) 
						{
							// The settings travel as one Hashtable argument, so the target method
							// must take exactly one parameter that accepts it.
							Hashtable registrationInfo = new Hashtable();
							registrationInfo.Add("LicenseState","Licensed");
							registrationInfo.Add("ProductName","Elements(Ex)");
							registrationInfo.Add("ThrowExceptions",false);
							object[] regArgs = new object[1];
							regArgs[0] = registrationInfo;
							regMethod.Invoke(builderRegType,regArgs);   
						}
						else
						{
							throw new ApplicationException("Could not locate method BuilderRegistration.IDERegister");
						}
					}
					else
					{
						throw new ApplicationException("Could not locate static method BuilderRegistration");
					}
				}
				else
				{
					throw new ApplicationException("Could not load assembly " + aboutAssemblyPath);
				}
			}
			catch(Exception ex)
			{
				StringBuilder errMsg = new StringBuilder(2048);
				errMsg.AppendFormat("Exception occurred while registering {0}","Elements(Ex)");
				errMsg.AppendFormat("{0}{1}{0}",Environment.NewLine,ex.Message);
				errMsg.AppendFormat("{0}Stack trace:{0}",Environment.NewLine);
				errMsg.AppendFormat("{0}{1}{0}",Environment.NewLine,ex.StackTrace);
				// When the failure happens inside the invoked method, Invoke wraps it in
				// TargetInvocationException, so the real cause and its trace are in the inner
				// exception.
				if (ex.InnerException != null)
				{
					errMsg.AppendFormat("{0}Inner exception:{0}",Environment.NewLine);
					errMsg.AppendFormat("{0}{1}{0}",Environment.NewLine,ex.InnerException.Message);
					errMsg.AppendFormat("{0}Stack trace:{0}",Environment.NewLine);
					errMsg.AppendFormat("{0}{1}{0}",Environment.NewLine,ex.InnerException.StackTrace);
				}
			}
		}

	}
}
