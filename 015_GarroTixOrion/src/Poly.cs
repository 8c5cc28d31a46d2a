/*
 * Static helpers built on reflection and BinaryFormatter. They read and write properties and
 * fields by name or by path arrays, and turn objects into bytes, base64 or files and back. They
 * also make deep copies, copy member values between two objects, serialize to UTF-16 XML and
 * create instances by type name. Copy runs CopyFieldValues and then CopyProperyValues, and each
 * value these move goes through Serializiraj, a serialize-then-deserialize round trip, so the
 * destination receives deserialized copies. Every binary deserialization path sets
 * CP_AllowAllAssemblyVersionsDeserializationBinder on its formatter.
 */
namespace GarroTix.Orion {
    using System;
    using System.ComponentModel.Design;
    using System.Data;
    using System.IO;
    using System.Reflection;
    using System.Runtime.Serialization;
    using System.Runtime.Serialization.Formatters.Binary;
    using System.Text;
    using System.Windows.Forms;
    using System.Xml;
    using System.Xml.Serialization;

    public sealed class Poly {
        /// <summary>
        /// DeclaredOnly limits lookups to members declared on the object's runtime type. The second
        /// constant also finds inherited members, though reflection does not return a base class's
        /// private ones.
        /// </summary>
        public const BindingFlags BindingFilter = BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;
        public const BindingFlags BindingFilter2 = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;

        #region Properties

        /// <summary>
        /// Returns null when there is no Name property or its value is not a string, since GetValue
        /// swallows the failed cast.
        /// </summary>
        public static string ObjectName( object o ) {
            string res = GetValue<string>( o, "Name", null );

            return res;
        }

        /// <summary>
        /// Walks the path one segment at a time: for {"A","B"} it reads o.A, then B on that result.
        /// A missing segment yields null and the next step throws NullReferenceException. An empty
        /// array throws IndexOutOfRangeException.
        /// </summary>
        public static object GetPropertyValue( object o, string[] propertyPath ) {
            object res = o;
            string prop = propertyPath[propertyPath.Length - 1];

            if( propertyPath.Length > 1 ) {
                for( int i = 0; i < propertyPath.Length - 1; i++ ) {
                    res = GetPropertyValue( res, propertyPath[i] );
                }
            }

            res = GetPropertyValue( res, prop );

            return res;
        }

        /// <summary>
        /// Only public properties are seen, and a missing or unreadable property returns null, the
        /// same as a property whose value is null.
        /// </summary>
        public static object GetPropertyValue( object o, string property ) {
            object res = null;
            if( HasReadableProperty( o, property ) )
                res = o.GetType().GetProperty( property ).GetValue( o, null );

            return res;
        }

        /// <summary>
        /// Finds public or non-public, instance or static, inherited properties, and does nothing
        /// if none matches. Pass null as index unless the property is indexed.
        /// </summary>
        public static void SetPropertyValue( object o, string propName, object value, object[] index ) {
            if( HasProperty( BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic, o, propName ) )
                o.GetType().GetProperty( propName, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic ).
                    SetValue( o, value, index );
        }

        /// <summary>
        /// Gets provided object's property by specified parameters. 
        /// </summary>
        /// <typeparam name="T">Return type</typeparam>
        /// <param name="o">The object</param>
        /// <param name="property">The name of the property</param>
        /// <param name="ix">(optional) property index</param>
        public static T GetValue<T>( object o, string property, object[] ix ) {
            T ret;
            ret = default( T );
            try {
                // Declared members are tried before inherited ones. Any exception is swallowed and
                // default(T) returned, including a failed cast such as reading an int property as
                // long.
                if( HasProperty( BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic, o, property ) ) {
                    ret = ( T )o.GetType().GetProperty( property, BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic ).GetValue( o, ix );
                } else {
                    if( HasProperty( BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic, o, property ) ) {
                        ret = ( T )o.GetType().GetProperty( property, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic ).GetValue( o, ix );
                    }
                }
            } catch { }
            return ret;
        }

        public static void SetValue( object o, string property, object value ) {
            object tmp = value;

            if( property != null ) {
                // Only public properties are found; an unknown name leaves pi null and throws
                // NullReferenceException. The value's runtime type must be assignable to the
                // property type, so an int for a long property throws. A null value skips the
                // check.
                PropertyInfo pi = o.GetType().GetProperty( property );
                if( tmp != null ) {
                    if( !pi.PropertyType.IsAssignableFrom( value.GetType() ) ) throw new Exception(
                            String.Format( "SetValue({0}:, '{2}' ({1}), {3}): '{2}' ({1}) isn't assignable from {3}.",
                            o.GetType(), pi.PropertyType, property, tmp.GetType() ) );
                }
                pi.SetValue( o, tmp, null );
            } else {
                if( tmp != null ) {
                    if( !o.GetType().IsAssignableFrom( tmp.GetType() ) )
                        throw new Exception( String.Format( "SetValue({0}, '{1}', {2}): {0} isn't assignable from {2}.", o.GetType(), property, tmp.GetType() ) );
                }
                o = tmp;
            }
        }

        /// <summary>
        /// Resolves every segment but the last with GetPropertyValue, then sets the last:
        /// {"A","B","C"} writes C on o.A.B.
        /// </summary>
        public static void SetValue( object o, string[] propertyPath, object value ) {
            object res = o;
            string prop = propertyPath[propertyPath.Length - 1];

            if( propertyPath.Length > 1 ) {
                for( int i = 0; i < propertyPath.Length - 1; i++ ) {
                    res = GetPropertyValue( res, propertyPath[i] );
                }
            }

            SetValue( res, prop, value );
        }

        public static T GetFieldValue<T>( object o, string field ) {
            T ret;
            ret = default( T );

            // Also searches inherited fields, but not a base class's private ones. A missing field
            // gives default(T), while a value of the wrong type throws InvalidCastException.
            if( HasField( BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic, o, field ) )
                ret = ( T )o.GetType().GetField( field, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic ).GetValue( o );

            return ret;
        }

        #endregion


        #region ObjectHandling

        public static byte[] SerializeObject( IFormatter formatter, object pObject ) {
            // The root type is checked up front for a clear message. A non-serializable object
            // deeper in the graph fails inside the formatter and is rethrown with the root type's
            // name and the original as inner exception. Null input throws NullReferenceException.
            if( !pObject.GetType().IsSerializable )
                throw new Exception( string.Format( "Type {0} is not serializable.", pObject.GetType() ) );

            MemoryStream memoryStream = new MemoryStream();
            try {
                formatter.Serialize( memoryStream, pObject );
            } catch( Exception e ) {
                throw new Exception( string.Format( "SerializeObject({0}) failed.", pObject.GetType().Name ), e );
            }
            return memoryStream.ToArray();
        }
        public static byte[] SerializeObject( object pObject ) {
            return SerializeObject( new BinaryFormatter(), pObject );
        }

        public static object DeserializeObject( IFormatter formatter, byte[] raw ) {
            MemoryStream memoryStream = new MemoryStream( raw );
            // The binder is set on the formatter passed in, so the caller's formatter keeps it
            // after the call.
            formatter.Binder = new CP_AllowAllAssemblyVersionsDeserializationBinder();
            return formatter.Deserialize( memoryStream );
        }
        public static object DeserializeObject( byte[] raw ) {
            return DeserializeObject( new BinaryFormatter(), raw );
        }
        public static T DeserializeObject<T>( byte[] raw ) {
            MemoryStream memoryStream = new MemoryStream( raw );
            var binFormatter = new BinaryFormatter();
            binFormatter.Binder = new CP_AllowAllAssemblyVersionsDeserializationBinder();
            // A stream holding another type throws InvalidCastException only after the whole graph
            // has been deserialized.
            return ( T )binFormatter.Deserialize( memoryStream );
        }

        public static object UčitajObjekt( string path ) {
            byte[] raw = File.ReadAllBytes( path );
            return DeserializeObject( raw );
        }

        /// <summary>
        /// Copy all values from source to destination whereever such fields and/or properties exist.
        /// </summary>
        /// <param name="source">Source object</param>
        /// <param name="destination">Destination object</param>
        public static void Copy( object source, object destination ) {
            // Fields go first and properties second, so property setters run, and raise any
            // notifications, after the raw field values are in place. Both steps use declared-only
            // lookups on the source. For a Parametar this copies only vrijednost,
            // serializationContent and their properties, not Naziv or Oznaka from Objekt.
            CopyFieldValues( source, destination );
            CopyProperyValues( source, destination );
        }

        /// <summary>
        /// Converts given object to base64 string
        /// </summary>
        /// <param name="o">The object</param>
        /// <returns>Base64 string value</returns>
        public static string ObjectToBase64( object o ) {
            MemoryStream ms = new MemoryStream();
            byte[] data = SerializeObject( o );
            return Convert.ToBase64String( data );
        }

        /// <summary>
        /// Generic method to convert base64 string to a some type of object 
        /// </summary>
        /// <typeparam name="T">The type of object to be returned</typeparam>
        /// <param name="data">The base64 string</param>
        /// <returns>T</returns>
        public static T ObjectFromBase64<T>( string data ) {
            // Bad base64, a deserialization error or a wrong T is swallowed and gives default(T).
            // The non-generic overload below lets the same exceptions through.
            T oData;
            oData = default( T );
            try {
                byte[] raw = Convert.FromBase64String( data );
                var o = DeserializeObject( raw );
                if( o != null )
                    oData = ( T )o;
            } catch { }
            return oData;
        }
        /// <summary>
        /// Non-generic method to convert base64 string to a some type of object 
        /// </summary>
        /// <param name="data">The base64 string</param>
        /// <returns>object</returns>
        public static object ObjectFromBase64( string data ) {
            object o = null;
            byte[] raw = Convert.FromBase64String( data );
            o = DeserializeObject( raw );
            return o;
        }

        public static object Clone( object pObject ) {
            // Deep copy by a binary round trip, so every object reachable through serialized
            // fields must be serializable. NonSerialized fields come back as their default, e.g.
            // an OsnovniObjekt copy has no non-serializable PropertyChanged subscribers.
            if( pObject != null ) {
                byte[] buffer = SerializeObject( pObject );
                return DeserializeObject( buffer );
            } else {
                return null;
            }
        }
        public static T Clone<T>(T pObject) {
            // For a non-nullable value type the test always passes, so the value is boxed and
            // round-tripped too.
            if (pObject != null) {
                byte[] buffer = SerializeObject(pObject);
                return (T) DeserializeObject(buffer);
            } else {
                return default(T);
            }
        }

        /// <summary>
        /// Same round trip as Clone; the Copy helpers call it for each value, and null passes
        /// through as null.
        /// </summary>
        public static object Serializiraj( object pObject ) {
            if( pObject != null ) {
                byte[] buffer = SerializeObject( pObject );
                return DeserializeObject( buffer );
            } else {
                return null;
            }
        }

        /// <summary>
        /// Copy all property values from source to valid destination
        /// </summary>
        /// <param name="s">Source object</param>
        /// <param name="d">Destination object</param>
        /// <returns>number of properties copied</returns>
        public static int CopyProperyValues( object s, object d ) {
            int count;
            PropertyInfo[] props;
            object value;
            object valueClone;

            if( s == null || d == null ) return 0;

            count = 0;

            // Source properties are declared-only, while the destination uses the default public
            // lookup. A non-public source property is therefore copied only if the destination has
            // a public writable one of that name.
            props = GetAllProps( s );

            foreach( PropertyInfo pi in props ) {
                if( !pi.CanRead )
                    continue;

                if( !( HasWritableProperty( d, pi.Name ) ) )
                    continue;

                // An indexed property throws here because no index is given. A non-serializable
                // value throws in Serializiraj and stops the loop, leaving earlier properties
                // already written to d.
                value = pi.GetValue( s, null );
                valueClone = Serializiraj( value );
                d.GetType().GetProperty( pi.Name ).SetValue( d, valueClone, null );
                count++;
            }
            return count;
        }
        public static int CopyProperyValues( BindingFlags bindings, object s, object d ) {
            int count;
            PropertyInfo[] props;
            object value;
            object valueClone;

            if( s == null || d == null ) return 0;

            count = 0;

            // The source list, the destination lookup and the write all use the given flags, so
            // non-public properties can be copied when the flags include NonPublic.
            props = GetAllProps( bindings, s );

            foreach( PropertyInfo pi in props ) {
                if( !pi.CanRead )
                    continue;

                if( !( HasWritableProperty( bindings, d, pi.Name ) ) )
                    continue;

                value = pi.GetValue( s, null );
                valueClone = Serializiraj( value );
                d.GetType().GetProperty( pi.Name, bindings ).SetValue( d, valueClone, null );
                count++;
            }
            return count;
        }
        /// <summary>
        /// Copy all field values from source to valid destination
        /// </summary>
        /// <param name="s">Source object</param>
        /// <param name="d">Destination object</param>
        /// <returns>number of fields copied</returns>
        public static int CopyFieldValues( object s, object d ) {
            // Declared-only, so only fields of the source's own runtime type are copied, not those
            // of its base classes.
            return CopyFieldValues( BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic, s, d );
        }
        public static int CopyFieldValues( BindingFlags bindings, object s, object d ) {
            int count;

            FieldInfo[] fields;
            object value;
            object valueClone;

            if( s == null || d == null ) return 0;

            count = 0;

            fields = GetAllFields( bindings, s );

            foreach( FieldInfo fi in fields ) {
                if( !HasField( bindings, d, fi.Name ) )
                    continue;

                value = fi.GetValue( s );
                valueClone = Serializiraj( value );
                // Field types are not compared, and a mismatch throws ArgumentException. With
                // Static in the flags, static fields are overwritten too, which every instance of
                // that type then sees.
                d.GetType().GetField( fi.Name, bindings ).SetValue( d, valueClone );
                count++;
            }
            return count;
        }

        #endregion
        #region Resource Reflection AND Meta

        public static bool HasProperty( object o, string property ) {
            // Declared-only, so a property inherited from a base class is reported as missing.
            return o.GetType().GetProperty( property, BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic ) != null;
        }

        public static bool HasProperty( BindingFlags bindings, object o, string property ) {
            return o.GetType().GetProperty( property, bindings ) != null;
        }

        public static bool HasField( object o, string field ) {
            return o.GetType().GetField( field, BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic ) != null;
        }

        public static bool HasField( BindingFlags bindings, object o, string field ) {
            return o.GetType().GetField( field, bindings ) != null;
        }

        public static bool HasReadableProperty( object o, string property ) {
            // Public properties only; a property with only a setter returns false.
            PropertyInfo pInfo = o.GetType().GetProperty( property );
            bool ret = false;

            if( pInfo != null )
                ret = pInfo.CanRead;

            return ret;
        }

        public static bool HasWritableProperty( object o, string property ) {
            // Public properties only; CanWrite is true whenever a setter exists.
            PropertyInfo pInfo = o.GetType().GetProperty( property );
            bool ret = false;

            if( pInfo != null )
                ret = pInfo.CanWrite;

            return ret;
        }

        public static bool HasWritableProperty( BindingFlags bindings, object o, string property ) {
            PropertyInfo pInfo = o.GetType().GetProperty( property, bindings );
            bool ret = false;

            if( pInfo != null )
                ret = pInfo.CanWrite;

            return ret;
        }

        public static PropertyInfo[] GetAllProps( object o ) {
            // Declared-only: members inherited from base classes are not listed.
            return o.GetType().GetProperties( BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic );
        }
        public static PropertyInfo[] GetAllProps( BindingFlags bindings, object o ) {
            return o.GetType().GetProperties( bindings );
        }

        public static FieldInfo[] GetAllFields( object o ) {
            return o.GetType().GetFields( BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic );
        }
        public static FieldInfo[] GetAllFields( BindingFlags bindings, object o ) {
            return o.GetType().GetFields( bindings );
        }

        #endregion
        #region ID3

        public static string UnicodeByteArrayToString( byte[] characters ) {
            // UTF-16 little-endian, the same encoding as Encoding.Unicode used by the XML helpers
            // below.
            UnicodeEncoding encoding = new UnicodeEncoding();
            string constructedString = encoding.GetString( characters );
            return ( constructedString );
        }

        public static byte[] StringToUnicodeByteArray( string pXmlString ) {
            UnicodeEncoding encoding = new UnicodeEncoding();
            byte[] byteArray = null;
            byteArray = encoding.GetBytes( pXmlString );
            return ( byteArray );
        }

        public static string XmlSerijalizacija( object pObject ) {
            string sRet = null;
            MemoryStream memoryStream = new MemoryStream();
            // The serializer is built for the runtime type; output is written as UTF-16 into
            // memory and decoded back to a string.
            XmlSerializer xs = new XmlSerializer( pObject.GetType() );
            XmlTextWriter xmlTextWriter = new XmlTextWriter( memoryStream, Encoding.Unicode );

            xs.Serialize( xmlTextWriter, pObject );
            memoryStream = ( MemoryStream )xmlTextWriter.BaseStream;
            sRet = UnicodeByteArrayToString( memoryStream.ToArray() );
            return sRet;
        }

        /// <description>Metoda prima serijaliziran XML string i vraća deSerijaliziran objekt koji je na obično string.</description>
        public static T XmlDeserijalizacija<T>( string pXmlizedString ) {
            T ret;
            ret = default( T );

            XmlDocument xmlDocument = new XmlDocument();

            XmlSerializer xs = new XmlSerializer( typeof( T ) );
            // The string goes back to UTF-16 bytes so XmlSerijalizacija output can be read as a
            // stream. The serializer is built for T, so the XML root must match T.
            MemoryStream mStream = new MemoryStream( StringToUnicodeByteArray( pXmlizedString ) );
            XmlTextWriter xmlTextWriter = new XmlTextWriter( mStream, Encoding.Unicode );

            ret = (T)xs.Deserialize( mStream );
            return ret;
        }

        public static object Load( IFormatter formatter, string fn ) {
            byte[] bin = File.ReadAllBytes( fn );
            // Reads the whole file into memory before deserializing.
            return DeserializeObject( formatter, bin );
        }

        public static T Load<T>( string fn ) {
            T ret;
            ret = default( T );

            byte[] bin = File.ReadAllBytes( fn );
            ret = DeserializeObject<T>( bin );
            return ret;
        }

        public static bool Save( object o, string fn ) {
            return Save( new BinaryFormatter(), o, fn );
        }
        public static bool Save( IFormatter formatter, object o, string fn ) {
            bool b = true;

            // SerializeObject runs before File.WriteAllBytes, so a serialization failure throws
            // and leaves an existing file untouched. Without an exception the result is true.
            File.WriteAllBytes( fn, SerializeObject( formatter, o ) );

            return b;
        }

        /// <summary>
        /// Instaciranje Remote tipa objekta iz drugog programa
        /// </summary>
        public static object Instanciraj( string assembly, string type ) {
            object o;
            // Needs the assembly's display name, the type's full name and a public parameterless
            // constructor.
            o = AppDomain.CurrentDomain.CreateInstanceAndUnwrap( assembly, type );
            if( o == null ) throw new Exception( string.Format( "Instanciranje novog objekta tipa {0} iz {1} nije uspjelo.", type, assembly ) );
            return o;
        }

        public static object Instanciraj( string st ) {
            Type[] types;
            // Compares full names of all loaded types case-insensitively, so "garrotix.orion.poly"
            // finds GarroTix.Orion.Poly. The first match in assembly order wins, and null means
            // nothing matched.
            foreach( Assembly ass in AppDomain.CurrentDomain.GetAssemblies() ) {
                types = ass.GetTypes();
                foreach( Type t in types ) {
                    if( t.FullName.ToLower() == st.ToLower() )
                        return Instanciraj( ass.FullName, t.FullName );
                }
            }
            return null;
        }

        public static T Instanciraj<T>() {
            // For classes this needs a public parameterless constructor, otherwise it throws
            // MissingMethodException; the Type overload below behaves the same.
            return (T)Activator.CreateInstance( typeof( T ) );
        }

        public static object Instanciraj( Type t ) {
            return Activator.CreateInstance( t );
        }
        #endregion
    }
}
