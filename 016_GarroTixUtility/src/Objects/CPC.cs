/*
 * Round-trips a CPC holding one grid configuration string as Base64-encoded XML. SaveToString
 * serializes this instance as UTF-16 XML and returns the bytes as Base64. Load decodes and
 * deserializes such a string, then passes the result and this instance to Poly.Copy. Both methods
 * pass exceptions to Ostalo.E rather than throwing.
 */
using System;
using System.Text;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Windows.Forms;

namespace GarroTix.Utility.Objects
{
    [Serializable()]
    public class CPC
    {
        public string GridConfiguration;

        public void Load(string data)
        {
            try
            {
                XmlDocument xDoc = new XmlDocument();
                XmlSerializer serializer = new XmlSerializer(typeof(CPC));
                // Malformed Base64 throws here, so the catch runs before Poly.Copy.
                MemoryStream ms = new MemoryStream(Convert.FromBase64String(data));
                XmlTextWriter xtr = new System.Xml.XmlTextWriter(ms, System.Text.Encoding.Unicode);
                XmlReaderSettings settings = new XmlReaderSettings();
                // With DTDs prohibited and no resolver, the reader refuses DTDs and fetches
                // nothing external.
                settings.DtdProcessing = DtdProcessing.Prohibit;
                settings.XmlResolver = null;
                // Deserialize builds a new object rather than filling this one, hence the copy
                // step.
                object obj = serializer.Deserialize(XmlReader.Create(ms, settings));
                Poly.Copy(obj, this);
            }
            catch (Exception e)
            {
                Ostalo.E(e);
            }
        }

        public string SaveToString()
        {
            string s = null;
            try
            {
                MemoryStream ms = new MemoryStream();
                XmlSerializer serializer = new XmlSerializer(this.GetType());
                XmlTextWriter xtr = new System.Xml.XmlTextWriter(ms, System.Text.Encoding.Unicode);
                serializer.Serialize(xtr, this);
                ms = (MemoryStream)xtr.BaseStream;
                // ToArray returns every written byte whatever the stream position.
                s = Convert.ToBase64String(ms.ToArray());
            }
            catch (Exception e)
            {
                Ostalo.E(e);
            }
            // Stays null when serialization failed.
            return s;
        }
    }
}
