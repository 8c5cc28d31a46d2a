/*
 * Message-box helpers for errors and file problems, plus an XML attribute editor and a recursive
 * form data-binding routine. ExceptionToString turns exceptions into text, which is shown with the
 * application's product name as the caption. Each MsgType selects a format string, buttons and an
 * icon, and the Msg overloads merge these with caller arguments through string.Format. Bind reads
 * binding instructions from control Tag strings and attaches a BindingWithConverter for each one.
 */
using System;
using System.Windows.Forms;
using System.Xml;

namespace GarroTix.Utility
{
    public sealed class Ostalo
    {
        /// <summary>
        /// GetMsgFormat has no text for Unknown, Custom or ErrorWritingFile.
        /// </summary>
        public enum MsgType
        {
            Unknown,
            Custom,
            ErrorReadingFile,
            ErrorWritingFile,
            Error,
            Error_Invalid_File,
            Warning,
            XmlNotFound,
            LocalizationCannotReadThisFileS
        }

        public static void E(Exception ex)
        {
            E(null, ex);
        }

        public static string ExceptionToString(Exception ex)
        {
            // The layout is the message, then the inner exception's message framed by blank lines
            // when there is one, then the stack trace under "Debug info". Deeper inner exceptions
            // are not shown.
            string exMessage = string.Format("{0}\r\n{1}\r\n\r\nDebug info: \r\n{2}", ex.Message, ex.InnerException != null ? string.Format("\r\nInner exception: {0}\r\n", ex.InnerException.Message) : "", ex.StackTrace);

            return exMessage;
        }

        public static void E(Form f, Exception ex)
        {
            string exMessage = ExceptionToString(ex);

            MessageBox.Show(f, exMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }


        /// <summary>
        /// Each format has a single {0} slot for the first caller argument. Kinds without a case
        /// return null.
        /// </summary>
        public static string GetMsgFormat(MsgType msgType)
        {
            string result = null;

            switch (msgType)
            {
                case MsgType.ErrorReadingFile:
                    result = "Error reading file:\r\n{0}";
                    break;
                case MsgType.Error:
                case MsgType.LocalizationCannotReadThisFileS:
                    result = "Cannot read this file:\r\n{0}";
                    break;
                case MsgType.Error_Invalid_File:
                    result = "Invalid file:\r\n{0}";
                    break;
                case MsgType.Warning:
                    result = "The file is empty or could not be read:\r\n{0}";
                    break;
                case MsgType.XmlNotFound:
                    result = "No XML definition found for:\r\n{0}";
                    break;

            }

            return result;
        }

        public static MessageBoxButtons GetMsgButtons(MsgType msgType)
        {
            return MessageBoxButtons.OK;
        }

        public static MessageBoxIcon GetMsgIcon(MsgType msgType)
        { 
            // Warning and XmlNotFound get the warning icon. Every other kind, including the error
            // kinds, gets the asterisk icon.
            if (msgType == MsgType.Warning || msgType == MsgType.XmlNotFound) return MessageBoxIcon.Warning;
            return MessageBoxIcon.Asterisk;
        }


        public static void Msg(Exception ex, object source, Form parent, Ostalo.MsgType msgType, params object[] args)
        {
            // Braces in the exception text are doubled so the final string.Format shows them as
            // literal text. For example, "Key {x}" becomes "Key {{x}}" and displays as "Key {x}".
            // Only the kind's {0} is filled from args, and a null format contributes empty text.
            string exMessage = string.Format("{0}\r\n{1}", GetMsgFormat(msgType), ExceptionToString(ex).Replace("{", "{{").Replace("}", "}}"));

            Msg(source, parent, GetMsgButtons(msgType), GetMsgIcon(msgType), exMessage, args);
        }

        public static void Msg(object source, Form parent, Ostalo.MsgType msgType, params object[] args)
        {
            // A kind with no format becomes an empty string, because string.Format throws on a
            // null format.
            string format = GetMsgFormat(msgType) ?? string.Empty;
            Msg(source, parent, GetMsgButtons(msgType), GetMsgIcon(msgType), format, args);
        }

        public static void Msg(object source, Form parent, MessageBoxButtons buttons, MessageBoxIcon icon, string format, params object[] args)
        {
            // args must cover every placeholder index used in format, or string.Format throws a
            // FormatException.
            string text = string.Format(format, args);            
            MessageBox.Show(parent, text, Application.ProductName, buttons, icon);
        }

        #region Moved From UtilCore.cs

        /// <summary>
        /// Returns true only after the file is saved. A load failure, a missing node or attribute,
        /// or a failed save is shown through E, and the method returns false.
        /// </summary>
        public static bool RenameXmlDocument(string xmlFile, string nodeXpath, string attributeName, string newAttributeValue)
        {
            bool result = false;

            try
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(xmlFile);

                XmlNode node = doc.SelectSingleNode(nodeXpath);
                node.Attributes[attributeName].Value = newAttributeValue;
                doc.Save(xmlFile);

                result = true;
            }
            catch (Exception ex)
            {
                E(ex);
            }

            return result;
        }

        #endregion Moved From UtilCore.cs

        public static void Bind(Control c, object dataSource)
        {
            if (c.Tag != null)
            {
                // The Tag must read ControlProperty=SourceProperty. For example, "Text=Name" binds
                // the control's Text to the source's Name. Any other number of '='-separated
                // pieces leaves the control's bindings untouched.
                string[] x = c.Tag.ToString().Split('=');
                if (x.Length == 2)
                {
                    string controlProperty = x[0];
                    string objectProperty = x[1];

                    // Existing bindings are removed first, because WinForms refuses a second
                    // binding on the same control property when rebinding to a new source.
                    c.DataBindings.Clear();
                    if (dataSource != null)
                    {
                        // If the source has no public readable property of that name, the control
                        // is left unbound.
                        if(Poly.HasReadProperty(dataSource, objectProperty))
                        {
                            BindingWithConverter b = new BindingWithConverter(controlProperty, dataSource, objectProperty);
                            c.DataBindings.Add(b);
                        }
                    }
                    else
                    {
                        // With no source, the control property is cleared to null through
                        // reflection. A null value skips SetValue's type check.
                        Poly.SetValue(c, controlProperty, null);
                    }
                }
            }
            // Children are visited whether or not this control had a usable Tag, so the whole
            // control tree is covered.
            foreach (Control kid in c.Controls)
            {
                Bind(kid, dataSource);
            }
        }
    }
}
