/*
 * Computes the MD5 hash of a file's contents and returns it as uppercase hexadecimal text.
 */
using System;
using System.IO;
using System.Security.Cryptography;

namespace Talratra.AutomationServer.Service.Tools {
    public class FileTools {

        /// <summary>
        /// see: http://support.microsoft.com/kb/303974/en-us
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public static string MD5FileHash(string fileName) {
            var crypto = new MD5CryptoServiceProvider();
            using (var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)) {
                crypto.ComputeHash(fs);
                fs.Close();
            }
            // BitConverter writes byte pairs separated by dashes, such as 0A-FF; removing the
            // dashes gives 0AFF, so a 16-byte MD5 hash becomes 32 characters.
            return BitConverter.ToString(crypto.Hash).Replace("-", "");
        }
            

    }
}
