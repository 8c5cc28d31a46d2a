/*
 * Reads a whole text file, picking its encoding by first parsing the file as XML and taking the
 * encoding the reader settled on at the root element. If that parse fails for any reason, the
 * UTF-16 encoding from GetDefaultCubePlayerEncoding is used instead. Read errors surface only
 * after the StreamReader has been closed.
 */
namespace GarroTix.Orion.Core {

    using System;
    using System.IO;
    using System.Text;
    using System.Xml;

    public sealed class EncodingUtility {
        public static Encoding GetDefaultCubePlayerEncoding() {
            return Encoding.Unicode;
        }

        public static string ReadFile( string fileName ) {
            Encoding encoding;
            try {
                using( MemoryStream stream = new MemoryStream( File.ReadAllBytes( fileName ) ) )
                using( XmlTextReader reader = new XmlTextReader( stream ) ) {
                    // With no resolver, external resources the document refers to are not fetched
                    // while the encoding is probed.
                    reader.XmlResolver = null;
                    reader.MoveToContent();
                    encoding = reader.Encoding;
                }
            } catch {
                encoding = GetDefaultCubePlayerEncoding();
            }
            StreamReader reader2 = new StreamReader( fileName, encoding );
            string text = null;
            Exception error = null;
            try {
                text = reader2.ReadToEnd();
            } catch( Exception exception ) {
                error = exception;
            } finally {
                reader2.Close();
            }
            if( error != null ) {
                throw error;
            }
            return text;
        }
    }
}
