using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Xunit;

public sealed class TransportTests
{
    private static readonly NameValueCollection Form = new NameValueCollection { { "key", "A-1" }, { "data", "<l>x y</l>" } };

    private static int FreePort()
    {
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        var port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        return port;
    }

    /// <summary>An HTTP listener on 127.0.0.1 that answers every request with the given status and text.</summary>
    private static HttpListener Serve(int status, string reply, List<string> seen)
    {
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:" + FreePort() + "/");
        listener.Start();
        new Thread(() =>
        {
            try
            {
                while (true)
                {
                    var context = listener.GetContext();
                    using (var reader = new StreamReader(context.Request.InputStream))
                    {
                        lock (seen) seen.Add(context.Request.HttpMethod + " " + context.Request.UserAgent + " " + context.Request.ContentType + " " + reader.ReadToEnd());
                    }
                    context.Response.StatusCode = status;
                    var bytes = Encoding.ASCII.GetBytes(reply);
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                }
            }
            catch (Exception) { }
        }) { IsBackground = true }.Start();
        return listener;
    }

    /// <summary>A socket server on 127.0.0.1 that reads each request and drops the first <paramref name="drops"/> connections unanswered.</summary>
    private static TcpListener Dropping(int drops, List<string> seen)
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        new Thread(() =>
        {
            try
            {
                while (true)
                {
                    using (var client = listener.AcceptTcpClient())
                    {
                        var stream = client.GetStream();
                        var buffer = new byte[8192];
                        var request = new StringBuilder();
                        var length = -1;
                        while (length < 0 || request.Length < length)
                        {
                            var read = stream.Read(buffer, 0, buffer.Length);
                            if (read == 0) break;
                            request.Append(Encoding.ASCII.GetString(buffer, 0, read));
                            var text = request.ToString();
                            var end = text.IndexOf("\r\n\r\n", StringComparison.Ordinal);
                            var header = text.IndexOf("Content-Length: ", StringComparison.OrdinalIgnoreCase);
                            if (end >= 0 && header >= 0)
                                length = end + 4 + int.Parse(text.Substring(header + 16, text.IndexOf('\r', header) - header - 16));
                        }
                        var all = request.ToString();
                        int count;
                        lock (seen) { seen.Add(all.Substring(all.IndexOf("\r\n\r\n", StringComparison.Ordinal) + 4)); count = seen.Count; }
                        if (count > drops)
                        {
                            var reply = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Length: 5\r\nConnection: close\r\n\r\n<ok/>");
                            stream.Write(reply, 0, reply.Length);
                        }
                    }
                }
            }
            catch (Exception) { }
        }) { IsBackground = true }.Start();
        return listener;
    }

    [Fact]
    public void TheFormIsPostedAndTheReplyReturned()
    {
        var seen = new List<string>();
        var listener = Serve(200, "<reply/>", seen);
        try
        {
            var reply = new FormUploader().PostRequest(First(listener), "POST", Form, null);
            Assert.Equal("<reply/>", Encoding.ASCII.GetString(reply));
            Assert.Equal(new[] { "POST MyApplication application/x-www-form-urlencoded key=A-1&data=%3cl%3ex+y%3c%2fl%3e" }, seen);
        }
        finally { listener.Close(); }
    }

    [Fact]
    public void AnHttpErrorIsRethrownWithoutARetry()
    {
        var seen = new List<string>();
        var listener = Serve(407, "proxy login", seen);
        try
        {
            var error = Assert.Throws<WebException>(() => new FormUploader().PostRequest(First(listener), "POST", Form, new NetworkCredential("u", "p")));
            Assert.Equal(WebExceptionStatus.ProtocolError, error.Status);
            Assert.Equal(HttpStatusCode.ProxyAuthenticationRequired, ((HttpWebResponse)error.Response).StatusCode);
            Thread.Sleep(200);
            Assert.Single(seen);
        }
        finally { listener.Close(); }
    }

    [Fact]
    public void ADroppedConnectionIsRetriedOnceWithTheSameForm()
    {
        var seen = new List<string>();
        var listener = Dropping(1, seen);
        try
        {
            var reply = new FormUploader().PostRequest(Url(listener), "POST", Form, null);
            Assert.Equal("<ok/>", Encoding.ASCII.GetString(reply));
            Assert.Equal(2, seen.Count);
            Assert.Equal(seen[0], seen[1]);
        }
        finally { listener.Stop(); }
    }

    [Fact]
    public void AConnectionThatFailsTwiceEndsInANetworkError()
    {
        var seen = new List<string>();
        var listener = Dropping(int.MaxValue, seen);
        try
        {
            var error = Assert.Throws<WebException>(() => new FormUploader().PostRequest(Url(listener), "POST", Form, null));
            Assert.NotEqual(WebExceptionStatus.ProtocolError, error.Status);
            Assert.Equal(2, seen.Count);
        }
        finally { listener.Stop(); }
    }

    private static string First(HttpListener listener)
    {
        foreach (var prefix in listener.Prefixes) return prefix;
        return null;
    }

    private static string Url(TcpListener listener) => "http://127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port + "/register";
}
