using System;
using System.Collections;
using System.ComponentModel;
using System.Reflection;

namespace GarroTix.Orion.Objekti {
	/// <summary>
	/// Binding helpers for Lista's ITypedList implementation.
	/// </summary>
	internal static class ListaHelpers {
		/// <summary>
		/// The browsable properties, sorted as Lista sorts its own, of the items of a list type:
		/// an array's element type, or the type of an IList's integer indexer. Any other type gives
		/// its own properties.
		/// </summary>
		public static PropertyDescriptorCollection GetListItemProperties(Type listType) {
			Type itemType = listType;
			if (listType.IsArray)
				itemType = listType.GetElementType();
			else if (typeof(IList).IsAssignableFrom(listType)) {
				PropertyInfo indexer = listType.GetProperty("Item", new Type[] { typeof(int) });
				if (indexer != null && indexer.PropertyType != typeof(object))
					itemType = indexer.PropertyType;
			}
			return TypeDescriptor.GetProperties(itemType, new Attribute[] { new BrowsableAttribute(true) }).Sort();
		}
	}
}
