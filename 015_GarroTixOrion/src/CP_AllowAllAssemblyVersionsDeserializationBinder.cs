using System;
using System.Reflection;
using System.Runtime.Serialization;

namespace GarroTix.Orion {
	/// <summary>
	/// Resolves a type even when the saved assembly version differs from the one loaded. Only the
	/// types the program's own files hold are let through: the GarroTix types, and the plain
	/// objects, primitives, enums, strings, arrays, collections and System.Drawing values they
	/// keep. Any other type, or one that cannot be found, is refused with a
	/// SerializationException, so it is not created.
	/// </summary>
	public class CP_AllowAllAssemblyVersionsDeserializationBinder : SerializationBinder {
		public override Type BindToType(string assemblyName,
		  string typeName) {
			Type typeToDeserialize = null;

			// The following line of code returns the type.
			typeToDeserialize = Type.GetType(String.Format(
				"{0}, {1}", typeName, assemblyName));
			if (typeToDeserialize != null)
				return Allowed(typeToDeserialize, typeName);
			else {
				Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
				// Falls back to the first loaded assembly that has the type name, whatever its
				// version.
				foreach (Assembly a in assemblies) {
					typeToDeserialize = a.GetType(typeName);
					if (typeToDeserialize != null)
						return Allowed(typeToDeserialize, typeName);
				}
				// Last tries the executing assembly; when this also fails the type is refused,
				// so the formatter does not bind it on its own.
				String currAssembly = Assembly.GetExecutingAssembly().FullName;
				typeToDeserialize = Type.GetType(String.Format("{0}, {1}", typeName, currAssembly));
				return Allowed(typeToDeserialize, typeName);
			}
		}

		private static Type Allowed(Type type, string typeName) {
			if (type == null || !IsAllowed(type))
				throw new SerializationException(String.Format("Type {0} is not allowed in a saved object.", typeName));
			return type;
		}

		private static bool IsAllowed(Type type) {
			if (type.HasElementType)
				return IsAllowed(type.GetElementType());
			if (type.IsPrimitive || type.IsEnum || type == typeof(object) || type == typeof(string) || type == typeof(decimal) || type == typeof(DateTime) || type == typeof(TimeSpan) || type == typeof(Guid))
				return true;
			if (type.IsGenericType)
				foreach (Type argument in type.GetGenericArguments())
					if (!IsAllowed(argument))
						return false;
			string space = type.Namespace ?? String.Empty;
			return space == "GarroTix" || space.StartsWith("GarroTix.") || space == "System.Collections" || space == "System.Collections.Generic"
				|| space == "System.Collections.ObjectModel" || (space == "System.Drawing" && type.Assembly == typeof(System.Drawing.Color).Assembly);
		}
	}
}
