/*
 * Appends a message, prefixed with the current local time, to a fixed log file using the system
 * default encoding. Append mode creates the file if it is absent.
 */
using System;
using System.IO;
using System.Text;

namespace HTTPModules.Ex03 {
    public class WriteMessage {

        public static void WriteToFile(string message) {
            string filePath = @"C:\Chap14_Ex03.log";
            FileStream fs = new FileStream(filePath, FileMode.Append, FileAccess.Write);
            StreamWriter sw = new StreamWriter(fs, Encoding.Default);

            sw.WriteLine(DateTime.Now.ToString() + " : " + message + "\n\n");
            sw.Flush();
            sw.Close();
        }
    }
}
