namespace GarroTix.Orion {
    using System;
    using System.Windows.Forms;

    /// <summary>
    /// Reports exceptions caught by the parts to the user.
    /// </summary>
    public sealed class Utility {
        /// <summary>
        /// The message, the inner exception's message when there is one, and the stack trace.
        /// </summary>
        public static string EMSG( Exception ex ) {
            return string.Format( "{0}\r\n{1}\r\n\r\nDebug info: \r\n{2}", ex.Message,
                ex.InnerException != null ? string.Format( "\r\nInner exception: {0}\r\n", ex.InnerException.Message ) : "", ex.StackTrace );
        }

        public static void E( Exception ex ) {
            EMSG_SenderName( ex, Application.ProductName );
        }

        /// <summary>
        /// Shows EMSG with the name of the code that caught the exception as the caption.
        /// </summary>
        public static void EMSG_SenderName( Exception ex, string senderName ) {
            MessageBox.Show( EMSG( ex ), senderName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
        }
    }
}
