/*
 * Reflection and binary-serialization helpers that read, write and copy members by name and
 * deep-copy objects. Deep copies come from a round trip through SerializeObject and
 * DeserializeObject. CopyFieldValues and CopyProperyValues send every copied value through that
 * round trip, so each copied value must be of a serializable type. SetValue, GetPropertyValue and
 * HasReadProperty find public members only, while the BindingFilter constants also reach
 * non-public ones.
 */
using System;
using System.Reflection;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

using GarroTix.Orion;

namespace GarroTix.Utility
{
    public sealed class Poly
    {
        /// <summary>
        /// Covers instance, static, public and non-public members. DeclaredOnly limits it to
        /// members declared on the object's exact runtime type, so inherited ones are left out.
        /// </summary>
        public const BindingFlags BindingFilter = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic |  BindingFlags.DeclaredOnly;
        /// <summary>
        /// The same as BindingFilter without DeclaredOnly, so inherited members are found too.
        /// </summary>
        public const BindingFlags BindingFilter2 = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;

        /// <summary>
        /// Returns default(T) when the property is missing, the cast fails or the getter throws. ix
        /// holds index arguments for indexed properties and is null for plain ones.
        /// </summary>
        public static T GetValue<T>(Object o, string property, object[] ix)
        {
            T result = default(T);
            
            try
            {
                if (HasProperty(BindingFilter2, o, property))
                    result = (T)o.GetType().GetProperty(property, BindingFilter2).GetValue(o, ix);
            }
            catch
            {
            }

            return result;
        }

        // pObject a binary to serialize
        public static byte[] SerializeObject(object pObject)
        {
            // Only the runtime type's Serializable mark is checked here. A member of a
            // non-serializable type still fails inside Serialize, and that failure is rethrown
            // wrapped with the type name.
            if (!pObject.GetType().IsSerializable)
                throw new Exception(string.Format("Type {0} is not serializable.", pObject.GetType()));

            MemoryStream mSerStr = new MemoryStream();
            try
            {
                BinaryFormatter bf = new BinaryFormatter();
                bf.Serialize(mSerStr, pObject);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("SerializeObject({0}) failed.", pObject.GetType().Name), ex);
            }

            return mSerStr.ToArray();
        }

        /// <summary>
        /// Reverses SerializeObject. raw must hold a complete BinaryFormatter payload, or
        /// Deserialize throws.
        /// </summary>
        public static object DeserializeObject(byte[] raw)
        {
            MemoryStream mSerStr = new MemoryStream(raw);            
            BinaryFormatter bf = new BinaryFormatter();
            bf.Binder = new CP_AllowAllAssemblyVersionsDeserializationBinder();
            return bf.Deserialize(mSerStr);
        }


        /// <summary>
        /// Reads the whole file into memory and deserializes it as one object, in the byte format
        /// that SerializeObject produces.
        /// </summary>
        public static object UčitajObjekt(string path)
        {
            byte[] buffer = File.ReadAllBytes(path);
            return DeserializeObject(buffer);
        }

        /// <summary>
        /// Fields are copied before properties, so a destination property setter runs last and its
        /// write wins over the copied field.
        /// </summary>
        public static void Copy(Object source, Object destination)
        {
            CopyFieldValues(source, destination);
            CopyProperyValues(source, destination);
        }

        /// <summary>
        /// Encodes the serialized bytes as Base64 text. ObjectFromBase64 reverses this.
        /// </summary>
        public static string ObjectToBase64(Object o)
        {
            MemoryStream mSerStr = new MemoryStream();       
            byte[] data = SerializeObject(o);
            return Convert.ToBase64String(data);

        }

        public static Object ObjectFromBase64(string data)
        {          
            byte[] buffer = new byte[data.Length];
            buffer = Convert.FromBase64String(data);
            return DeserializeObject(buffer);
        }

        /// <summary>
        /// Makes a deep copy by a serialization round trip, so the object graph is rebuilt rather
        /// than shared. A non-serializable type throws from SerializeObject.
        /// </summary>
        public static Object Clone(Object pObject)
        {
            if (pObject == null)
                return null;

            byte[] buffer = SerializeObject(pObject);
            Object result = DeserializeObject(buffer);

            return result;
        }

        public static T Clone<T>(T pObject)
        {
            if (pObject == null)
                return default(T);

            byte[] buffer = SerializeObject(pObject);
            T result = (T)DeserializeObject(buffer);

            return result;
        }

        /// <summary>
        /// Performs the same round trip as Clone and passes null through. The copy helpers use it
        /// so that each copied member value is an independent deep copy.
        /// </summary>
        public static object Serializiraj(object pObject)
        {
            if (pObject == null)
                return null;

            byte[] buffer = SerializeObject(pObject);
            object result = DeserializeObject(buffer);

            return result;
        }


        //Uvjet je da svojstva imaju i getter i getter inače ih prekindira (ako koristiš STL a ne CP uvijek imaj u vidu ovaj nedostatak)
        public static int CopyProperyValues(Object s, Object d)
        {
            // Returns the number of properties assigned, or 0 when either object is null.
            if (s == null || d == null) return 0;

            int result = 0;

            // Source properties are listed with BindingFilter, which includes non-public ones. The
            // writability check and the setter lookup below search public properties only, so a
            // non-public source property is copied only when the destination has a public one of
            // the same name.
            PropertyInfo[] pinfo = GetAllProps(s);

            foreach (PropertyInfo pi in pinfo)
            {
                if (!pi.CanRead)
                    continue;
                if (!HasWritableProperty(d, pi.Name))
                    continue;

                object pSourceValue = pi.GetValue(s, null);
                object pDestinationValue = Serializiraj(pSourceValue); 

                d.GetType().GetProperty(pi.Name).SetValue(d, pDestinationValue, null);

                result++;
            }

            return result;
        }

        //Uvjet je da svojstva imaju i getter i getter inače ih prekindira (ako koristiš STL a ne CP uvijek imaj u vidu ovaj nedostatak)
        public static int CopyProperyValues(BindingFlags bindings, Object s, Object d)
        {
            // Works like the other overload, except the given flags drive the listing, the
            // writability check and the setter lookup alike.
            if (s == null || d == null) return 0;

            int result = 0;

            PropertyInfo[] pinfo = GetAllProps(bindings, s);

            foreach (PropertyInfo pi in pinfo)
            {
                if (!pi.CanRead)
                    continue;
                if (!HasWritableProperty(bindings, d, pi.Name))
                    continue;

                object pSourceValue = pi.GetValue(s, null);
                object pDestinationValue = Serializiraj(pSourceValue);

                d.GetType().GetProperty(pi.Name, bindings).SetValue(d, pDestinationValue, null);

                result++;
            }

            return result;
        }


        /// <summary>
        /// Uses BindingFilter, so only fields declared on the source's own runtime type are copied.
        /// Inherited fields are skipped.
        /// </summary>
        public static int CopyFieldValues(Object s, Object d)
        {
            return CopyFieldValues(BindingFilter, s, d);
        }

        public static int CopyFieldValues(BindingFlags bindings, Object s, Object d)
        {
            if (s == null || d == null) return 0;

            int result = 0;

            FieldInfo[] finfo = GetAllFields(bindings, s);

            foreach (FieldInfo fi in finfo)
            {
                // A field is copied only when the destination's type declares a field of the same
                // name under the same flags. Field types are not compared, so a mismatch throws
                // from SetValue.
                if (!HasField(bindings, d, fi.Name))
                    continue;

                object pSourceValue = fi.GetValue(s);

                object pDestinationValue = Serializiraj(pSourceValue);

                d.GetType().GetField(fi.Name, bindings).SetValue(d, pDestinationValue);

                result++;
            }

            return result;
        }

        public static bool HasProperty(object o, string property)
        {
            return o.GetType().GetProperty(property, BindingFilter) != null;
        }

        public static bool HasProperty(BindingFlags bindings, object o, string property)
        {
            return o.GetType().GetProperty(property, bindings) != null;
        }

        public static bool HasField(object o, string field)
        {
            return o.GetType().GetField(field, BindingFilter) != null;
        }

        public static bool HasField(BindingFlags bindings, object o, string field)
        {
            return o.GetType().GetField(field, bindings) != null;
        }

        /// <summary>
        /// Looks up public properties only, so a non-public property reports false.
        /// </summary>
        public static bool HasReadableProperty(Object o, string property)
        {
            PropertyInfo propInfo = o.GetType().GetProperty(property);
            bool result = false;
            if (propInfo != null)
                result = propInfo.CanRead;
            return result;
        }

        public static bool HasWritableProperty(Object o, string property)
        {
            PropertyInfo propInfo = o.GetType().GetProperty(property);
            bool result = false;
            if (propInfo != null) 
                result = propInfo.CanWrite;
            return result;
        }

        public static bool HasWritableProperty(BindingFlags bindings, Object o, string property)
        {
            PropertyInfo propInfo = o.GetType().GetProperty(property, bindings);
            bool result = false;
            if (propInfo != null)
                result = propInfo.CanWrite;
            return result;
        }

        public static PropertyInfo[] GetAllProps(Object o)
        {
            return o.GetType().GetProperties(BindingFilter);
        }

        public static PropertyInfo[] GetAllProps(BindingFlags bindings, Object o)
        {
            return o.GetType().GetProperties(bindings);
        }

        public static FieldInfo[] GetAllFields(Object o)
        {
            return o.GetType().GetFields(BindingFilter);
        }

        public static FieldInfo[] GetAllFields(BindingFlags bindings, Object o)
        {
            return o.GetType().GetFields(bindings);
        }

        /// <summary>
        /// When a property name is given, the value is assigned through the public property of that
        /// name. A non-null value must be assignable to the property type, or an exception naming
        /// both types is thrown, and null skips that check.
        /// </summary>
        public static void SetValue(object o, string property, object value)
        {
            object val = value;

            if (property != null)
            {
                PropertyInfo propInfo = o.GetType().GetProperty(property);

                // There is conversion between null types 
                if (val != null)
                {
                    // If Value is not assignable to propInfo throw an exception. 
                    if (!propInfo.PropertyType.IsAssignableFrom(value.GetType()))
                        throw new Exception(string.Format("SetValue({0}:, '{2}' ({1}), {3}): '{2}' ({1}) isn't assignable from {3}.", o.GetType(), propInfo.PropertyType, property, val.GetType()));
                }

                propInfo.SetValue(o, val, null);
            }
            else
            {
                // There is conversion between null types 
                if (val != null)
                {
                    // If Value is not assignable to o throw an exception. 
                    if (!o.GetType().IsAssignableFrom(val.GetType()))
                        throw new Exception(string.Format("SetValue({0}, '{1}', {2}): {0} isn't assignable from {2}.", o.GetType(), property, val.GetType()));
                }

                o = val;
            }
        }

        /// <summary>
        /// Every segment but the last is read through GetPropertyValue. For example, ["Order",
        /// "Customer", "Name"] reads o.Order, then its Customer, and assigns Name on that object. A
        /// one-element path sets the property on o directly.
        /// </summary>
        public static void SetValue(object o, string[] propertyPath, object value)
        {
            object o2 = o;

            string property = propertyPath[propertyPath.Length - 1];

            if (propertyPath.Length > 1)
            {
                for (int i = 0; i < propertyPath.Length - 1; i++)
                {
                    o2 = GetPropertyValue(o2, propertyPath[i]);
                }
            }

            SetValue(o2, property, value);
        }

        /// <summary>
        /// Bind and GetPropertyValue use this check. It searches public properties only and returns
        /// false when the property is absent.
        /// </summary>
        public static bool HasReadProperty(Object o, string property)
        {
            PropertyInfo propInfo = o.GetType().GetProperty(property);
            bool result = false;
            if (propInfo != null) result = propInfo.CanRead;
            return result;
        }

        /// <summary>
        /// Returns null both for a missing or unreadable property and for a property whose value is
        /// null.
        /// </summary>
        public static Object GetPropertyValue(Object o, string property)
        {
            Object result = null;
            if (HasReadProperty(o, property))
                result = o.GetType().GetProperty(property).GetValue(o, null);
            return result;
        }

        /// <summary>
        /// The type needs a public parameterless constructor, or Activator throws.
        /// </summary>
        public static T Instanciraj<T>()
        {
            return (T)Activator.CreateInstance(typeof(T));
        }

        public static Object Instanciraj(Type t)
        {
            return Activator.CreateInstance(t);
        }
    }
}
