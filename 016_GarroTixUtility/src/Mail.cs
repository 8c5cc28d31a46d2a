/*
 * Saves a dragged file, given as a file group descriptor plus its contents, into the temporary
 * folder and returns the saved file's full path.
 */
using System;
using System.Text;
using System.IO;
using System.Windows.Forms;

namespace GarroTix.Utility
{
    public sealed class Mail
    {
        public static string ExtractOutlookAttachement(DragEventArgs e)
        {
            Stream FN = (Stream)e.Data.GetData("FileGroupDescriptor");
            MemoryStream FC = (MemoryStream)e.Data.GetData("FileContents", true);

            return ExtractOutlookAttachement(FN, FC);
        }

        public static string ExtractOutlookAttachement(Stream groupDescriptor, MemoryStream contents)
        {
            byte[] fileGroupDescriptor = new byte[512];
            groupDescriptor.Read(fileGroupDescriptor, 0, 512);
            StringBuilder fileName = new StringBuilder("");
            // The name is read one byte per character, starting at offset 76 and stopping at the
            // first zero byte.
            for (int i = 76; fileGroupDescriptor[i] != 0; i++)
            {
                fileName.Append(Convert.ToChar(fileGroupDescriptor[i]));
            }
            // The descriptor stream is closed here, but the contents stream is left open.
            groupDescriptor.Close();
            string path = Path.GetTempPath();
            string file = path + fileName;
            byte[] src = new byte[contents.Length];
            contents.Position = 0;
            contents.Read(src, 0, (int)contents.Length);
            // FileMode.Create overwrites any file of the same name already in the temporary
            // folder.
            FileStream target = new FileStream(file, FileMode.Create);
            target.Write(src, 0, src.Length);
            target.Close();

            return file;
        }
    }
}
