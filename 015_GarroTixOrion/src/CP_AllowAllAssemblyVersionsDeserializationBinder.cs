using System;
using System.Reflection;
using System.Runtime.Serialization;

namespace GarroTix.Orion {
	/// <summary>
	/// Resolves a type even when the saved assembly version differs from the one loaded.
	/// </summary>
	public class CP_AllowAllAssemblyVersionsDeserializationBinder : SerializationBinder {
		public override Type BindToType(string assemblyName,
		  string typeName) {
			Type typeToDeserialize = null;

			// The following line of code returns the type.
			typeToDeserialize = Type.GetType(String.Format(
				"{0}, {1}", typeName, assemblyName));
			if (typeToDeserialize != null)
				return typeToDeserialize;
			else {
				Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
				// Falls back to the first loaded assembly that has the type name, whatever its
				// version.
				foreach (Assembly a in assemblies) {
					typeToDeserialize = a.GetType(typeName);
					if (typeToDeserialize != null)
						return typeToDeserialize;
				}
				// Last tries the executing assembly; null is returned when this also fails.
				String currAssembly = Assembly.GetExecutingAssembly().FullName;
				typeToDeserialize = Type.GetType(String.Format("{0}, {1}", typeName, currAssembly));
				return typeToDeserialize;
			}
		}
	}
}
