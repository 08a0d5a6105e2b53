using System;
using System.IO;
using System.Net;
using System.Windows;
using System.Windows.Markup;
using System.Windows.Media.Media3D;
using System.Windows.Navigation;
using System.Windows.Resources;


/// <summary>
/// StreamResolver
/// </summary>
internal class StreamResolver
{
    /// <summary>
    /// This method returns a stream from a uri - the uri can be a web uri or a relative file uri.
    /// </summary>
    /// <param name="uriSource">The URI source.</param>
    /// <param name="element">The element.</param>
    /// <param name="requiredStream">if set to <c>true</c> a System.Exception will be thrown if stream cannot be returned</param>
    /// <param name="directory"></param>
    /// <returns></returns>
    public static Stream OpenModelStream(object uriSource, DependencyObject element, bool requiredStream, out string directory)
    {
        Stream stream = null;
        Uri baseUri = null;
        directory = null;

        // This pack URI authority form writes "/" as ",", for example "application:,,,".
        string onSiteOrigin = ":,,,";
        string onSiteOfOriginAuthority = "siteOfOrigin" + onSiteOrigin;
        string onApplicationAuthority = "application" + onSiteOrigin;

        // Converts source into URI, either relative or absolute   
        Uri relativeOrAbsoluteUri;

        if (uriSource is String)
        {
            relativeOrAbsoluteUri = new Uri((string)uriSource, UriKind.RelativeOrAbsolute);
        }
        else if (uriSource is Uri)
        {
            relativeOrAbsoluteUri = (Uri)uriSource;

            // An empty Uri always returns null, even when requiredStream is true.
            if (relativeOrAbsoluteUri.OriginalString == null || relativeOrAbsoluteUri.OriginalString == string.Empty)
                return null;
        }
        else
        {
            if (requiredStream)
                throw new Exception("Source must be string or Uri!");
            else
                return null;
        }


        // Retrieve BaseUri 
        // It is no problem that this can return NULL - 
        // the BaseUriHelper.GetBaseUri method is just retrieving property by calling DependencyObject.GetValue   
        if (!relativeOrAbsoluteUri.IsAbsoluteUri && element != null)
            baseUri = BaseUriHelper.GetBaseUri(element);

        // Create absolute URI 
        Uri absoluteUri;

        if (baseUri != null)
            absoluteUri = new Uri(baseUri, relativeOrAbsoluteUri);
        else
            absoluteUri = relativeOrAbsoluteUri;

        // Check if the Source is inside the assembly
        if (!absoluteUri.IsAbsoluteUri)
        {
            if (requiredStream)
                throw new Exception("Cannot get Absolute Uri from Source!");
            else
                return null;
        }


        if (absoluteUri.IsFile || absoluteUri.IsUnc)
        {
            // For file and UNC paths, the file's directory becomes the default texture directory.
            directory = Path.GetDirectoryName(absoluteUri.LocalPath);

            // FileShare.Read lets other readers open the file at the same time. The caller owns
            // the returned stream.
            stream = new FileStream(absoluteUri.LocalPath,            // Absolute file location 
                                    FileMode.Open,
                                    FileAccess.Read, 
                                    FileShare.Read);
        }
        else if (absoluteUri.Scheme == Uri.UriSchemeHttp || absoluteUri.Scheme == Uri.UriSchemeHttps)
        {
            // if the object is referenced with web uri, get the response stream from HttpWebRequest 
            WebRequest request = null;

            request = WebRequest.Create(absoluteUri);

            if (request != null)
            {
                // Get the response stream from the request's response.
                stream = (request.GetResponse()).GetResponseStream();
            }
            else
            {
                if (requiredStream)
                    throw new Exception("Cannot create WebRequest from Uri!");

                return null;
            }
        }
        else
        {
            StreamResourceInfo info = null;

            if (Application.Current != null)
            {
                // Authority comparison ignores case, so "SiteOfOrigin:,,," also matches.
                if (String.Compare(absoluteUri.Authority, onSiteOfOriginAuthority, /*ignoreCase=*/true) == 0) // siteOfOrigin
                {
                    info = Application.GetRemoteStream(absoluteUri);

                    if (info != null && !string.IsNullOrEmpty(absoluteUri.LocalPath))
                        directory = @"pack://" + onSiteOfOriginAuthority + absoluteUri.LocalPath;
                }
                else if (String.Compare(absoluteUri.Authority, onApplicationAuthority, /*ignoreCase=*/true) == 0) // application
                {
                    // Content files are tried first, then embedded resources.
                    info = Application.GetContentStream(absoluteUri);

                    if (info == null)
                        info = Application.GetResourceStream(absoluteUri);

                    if (info != null && !string.IsNullOrEmpty(absoluteUri.LocalPath))
                        directory = @"pack://" + onApplicationAuthority + absoluteUri.LocalPath;
                }
            }
            else // Application.Current is null when objects is created in FIREFOX
            {
                info = null;
                // Without an Application object, a failed lookup returns null instead of throwing.
                requiredStream = false;
            }


            if (info != null)
            {
                stream = info.Stream;
            }
            else // try to get file from URI Authority - for example to read a file from System.Resources
            {
                // Second try to get from web or file system
                try
                {
                    WebRequest request = WebRequest.Create(absoluteUri);
                    if (request != null)
                    {
                        using (WebResponse response = request.GetResponse())
                        {
                            // A response with zero or unknown length yields no stream.
                            if (response.ContentLength > 0)
                            {

                                byte[] sourceBytes = new byte[response.ContentLength];

                                using (Stream responseStream = response.GetResponseStream())
                                {
                                    // The body is copied byte by byte into memory so the returned
                                    // stream can seek. ReadByte returns -1 at end of stream, and
                                    // Convert.ToByte throws on it, which the empty catch below
                                    // absorbs.
                                    for (int i = 0; i < Convert.ToInt32(response.ContentLength); i++)
                                    {
                                        sourceBytes[i] = Convert.ToByte(responseStream.ReadByte());
                                    }
                                }

                                stream = new MemoryStream(sourceBytes);
                            }
                        }
                    }
                }
                catch
                {
                }
            }

            // Non-short-circuit '&'. Both operands are simple, so the result equals '&&'.
            if (stream == null & requiredStream)
                throw new Exception("Cannot resolve URI's Host!");

        }

        return stream;
    }
}
