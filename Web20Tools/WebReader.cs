using System;
using System.IO;
using System.Net;

namespace Web20Tools
{
    /// <summary>
    /// Reads a document from an http(s) address or from a file.
    /// </summary>
    internal static class WebReader
    {
        /// <summary>
        /// Returns the bytes at the address; user and password, when given, go with the request
        /// as HTTP basic authentication.
        /// </summary>
        internal static byte[] Read(string address, string userName, string password)
        {
            Uri uri;
            if (!Uri.TryCreate(address, UriKind.Absolute, out uri) || uri.IsFile)
            {
                return File.ReadAllBytes(uri != null ? uri.LocalPath : address);
            }
            using (WebClient client = new WebClient())
            {
                if (!String.IsNullOrEmpty(userName))
                {
                    // Sent with the first request: a server behind basic authentication need not
                    // challenge first.
                    string pair = userName + ":" + password;
                    client.Headers[HttpRequestHeader.Authorization] =
                        "Basic " + Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(pair));
                }
                return client.DownloadData(uri);
            }
        }
    }
}
