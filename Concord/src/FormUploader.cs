using System.ComponentModel;
using System.Net;
using System.Collections.Specialized;
using System.Runtime.InteropServices;

[ComVisible(false)]
[EditorBrowsable(EditorBrowsableState.Never)]
internal sealed class FormUploader : IWebTransport
{
    public FormUploader() {}

    public byte[] PostRequest(string url, string httpMethod, NameValueCollection formValues, NetworkCredential creds)
    {
        WebClient oClient = null;
        byte[] bytes = null;
        IWebProxy oProxy = null;

        oProxy = WebRequest.DefaultWebProxy;

        if (oProxy != null && creds != null)
        {
            oProxy.Credentials = creds;
        }
        else if (oProxy != null)
        {
            oProxy.Credentials = CredentialCache.DefaultCredentials;
        }

        try
        {
            oClient = new WebClient();
            oClient.Headers.Add("User-Agent", "MyApplication");
            if (oProxy != null)
            {
                oClient.Proxy = oProxy;
            }

            bytes = oClient.UploadValues(url, httpMethod, formValues);
        }
        catch (WebException proxyException)
        {
            // HTTP 4xx or 5xx errors are rethrown to the caller.
            if (proxyException.Status == WebExceptionStatus.ProtocolError)
            {
                throw;
            }

            oClient = new WebClient();
            oClient.Headers.Add("User-Agent", "MyApplication");
            if (oProxy != null)
            {
                oClient.Proxy = oProxy;
            }

            bytes = oClient.UploadValues(url, httpMethod, formValues);
        }

        return bytes;
    }
}
