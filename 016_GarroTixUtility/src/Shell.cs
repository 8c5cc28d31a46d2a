/*
 * Process and folder helpers. Execute starts whatever the file name resolves to without waiting,
 * and EnumerateFiles returns the bare names of files directly inside a folder.
 */
using System.Collections.Generic;
using System.IO;

namespace GarroTix.Utility
{
    public sealed class Shell
    {
        public static void Execute(string fileName)
        {
            System.Diagnostics.Process p = new System.Diagnostics.Process();
            p.EnableRaisingEvents = false;
            p.StartInfo.FileName = fileName;
            p.Start();
        }

        public static string[] EnumerateFiles(string path)
        {
            List<string> result = new List<string>();

            // Subfolders are not searched.
            string[] filesFullPath = Directory.GetFiles(path);

            foreach (string filePath in filesFullPath)
            {
                FileInfo fileInfo = new FileInfo(filePath);
                result.Add(fileInfo.Name);
            }

            return result.ToArray();
        }
    }
}
