/*
 * Serves help files to the client by turning a requested path into a file on disk. The path is
 * first normalized: forward slashes become backslashes, and any HelpFileId-<id> segment is swapped
 * for the location held in the profile variable HELP-FILE-<id>. A MIME type is then picked from
 * the file extension, and the file bytes are read. A missing file gives an empty byte array
 * instead of an error.
 */
using System;
using System.IO;
using WebVerifyCore;

namespace BRAROZO.X4D.WebVerify.Core.Controller
{
    partial class VerifyController
    {
        public class HelpController
        {

            VerifyController ctl;
            public HelpController(VerifyController _ctl) {
                ctl = _ctl;
            }


            public void GetHelpFile(string path, out byte[] resultBytes, out string contentType) {
                
                // Normalize first, so that the MIME lookup and the existence check both see the
                // substituted path.
                path = NormalizeInstallationPath(path);
                // The content type depends only on the extension, so a missing file still reports
                // one.
                contentType = GetMimeTypeForPath(path);
	            if (!File.Exists(path))
		            resultBytes = new byte[0];
	            else
                    resultBytes = File.ReadAllBytes(path);
            }

            /// <summary>
            /// Example: "docs/HelpFileId-7/index.html" becomes "docs\HelpFileId-7\index.html". The
            /// id is "7", the value of variable HELP-FILE-7 minus its first character replaces
            /// "HelpFileId-7", and the rest of the path is kept.
            /// </summary>
            private string NormalizeInstallationPath(string path) {

                path = path.Replace('/', '\\');
                int i = path.IndexOf("HelpFileId-");
                if (i >= 0) {
                    // The marker has 11 characters, so id starts right after it and runs to the
                    // next backslash or to the end.
                    string id = path.Substring(i + 11);
                    int k = id.IndexOf('\\');
                    id = id.Substring(0, k < 0 ? id.Length : k);
                    string helpfile = Appearance.ProfileConfiguration.variables.Find(x => x.Name == "HELP-FILE-" + id).Value.Substring(1);
                    path = path.Replace("HelpFileId-" + id, helpfile);
                }
                return path;
            }

            private string GetMimeTypeForPath(string path) {
                // The match is exact and case-sensitive, so ".PNG" or ".htm" falls through to
                // text/plain.
                switch (Path.GetExtension(path))
                {
                    case ".png": return "image/png";
                    case ".jpg": return "image/jpeg";
                    case ".js": return "application/javascript";
                    case ".css": return "text/css";
                    case ".html": return "text/html";
                    default: return "text/plain";
                }
            }
        }
    }
}
