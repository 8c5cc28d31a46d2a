/*
 * An XmlDocument whose Save overrides each first make sure the document opens with an XML
 * declaration set to UTF-16 and standalone, then write it out. File names and XmlWriters go
 * through the base writer, a TextWriter gets raw OuterXml, and a stream gets UTF-16 bytes. Loading
 * goes straight to the base class, except that an empty file name is ignored.
 */
using System;
using System.Text;
using System.Xml;
using System.IO;

namespace Garrotix.Orion.Core {    
    public class CubePlayerXmlDocument : XmlDocument {
        public CubePlayerXmlDocument() {
            // With no resolver, external resources such as DTDs named in loaded XML are not
            // fetched.
            XmlResolver = null;
        }

        /// <summary>
        /// Reuses a leading declaration, or inserts a new one before the root, and sets it to
        /// UTF-16 and standalone. On an empty document FirstChild is null, so the exception is
        /// caught and null is returned, which is why Save(TextWriter) checks for null.
        /// </summary>
        private XmlDeclaration InitDeclaration() {
            XmlDeclaration decl = null;
            try {
				if ((this.FirstChild.NodeType == XmlNodeType.XmlDeclaration)) {
					decl = (XmlDeclaration)this.FirstChild;
					decl.Encoding = "UTF-16";
                    decl.Standalone = "yes";
                } else {
                    decl = CreateXmlDeclaration("1.0", null, null);
					decl.Encoding = "UTF-16";
                    decl.Standalone = "yes";
                    XmlElement root = this.DocumentElement;
                    this.InsertBefore(decl, root);
                }
            } catch (Exception) {
            }
            return decl;
        }

        public override void Save(string filename) {
            XmlDeclaration decl = InitDeclaration();
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.Indent = true;
			settings.IndentChars = "\t";
			settings.Encoding = Encoding.GetEncoding(GetFileEncoding(filename));
			settings.NewLineHandling = NewLineHandling.Replace;
            try {
                // Failures are passed on to the caller.
                base.Save(filename);
            } catch (Exception) {
                throw;
            }
        }

		public override void Save(TextWriter writer) {
			XmlWriterSettings settings  = new XmlWriterSettings();
			settings.Indent             = true;
			settings.IndentChars        = "\t";
			settings.Encoding           = writer.Encoding;
			settings.NewLineHandling    = NewLineHandling.Replace;

			XmlDeclaration decl         = InitDeclaration();
			if (decl != null)
				decl.Encoding           = writer.Encoding.WebName;

			// Writes OuterXml without indentation; the declaration names the writer's encoding.
			writer.Write(this.OuterXml);
		}

		public override void Save(Stream outStream) {
			XmlDeclaration decl = InitDeclaration();
			
            // UnicodeEncoding here is UTF-16 little-endian, and GetBytes writes no byte order
            // mark, matching the UTF-16 the declaration names.
            UnicodeEncoding enc = new UnicodeEncoding();
            byte[] output = enc.GetBytes(this.OuterXml);
            outStream.Write(output, 0, output.Length);
		}

		public override void Save(XmlWriter w) {
			XmlDeclaration decl = InitDeclaration();
            base.Save(w);
		}

        private string GetFileEncoding(string fileName) {
			return "UTF-16";
        }

        /// <summary>
        /// A null or empty name leaves the current contents in place.
        /// </summary>
        public override void Load(string filename) {
            if (!String.IsNullOrEmpty(filename))
				base.Load(filename);
        }

        public override void Load(Stream inStream) {
            base.Load(inStream);
        }

        public override void Load(TextReader txtReader) {
            base.Load(txtReader);
        }

        public override void Load(XmlReader reader) {
            base.Load(reader);
        }

        public override void LoadXml(string xml) {
            base.LoadXml(xml);
        }
    }
}
