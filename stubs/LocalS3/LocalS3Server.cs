// Local replacement for the S3 service that 024_TPDotNetDll's AmazonCloudDrive talks to (S3 can't be had here).
// Serves the calls that code makes (list, get, head, put and delete of objects, with x-amz-meta-* metadata) on
// 127.0.0.1, path style: <root>/<bucket>/<key> is the object, <root>/.meta/<bucket>/<key> holds its headers.
// Start: LocalS3.exe <root folder> [port]; the client is pointed at it by AWS_ENDPOINT_URL_S3=http://127.0.0.1:<port>.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security;
using System.Security.Cryptography;
using System.Text;
using System.Threading;

namespace LocalS3
{
    public class LocalS3Server : IDisposable
    {
        private readonly string _root;
        private readonly HttpListener _listener = new HttpListener();
        private Thread _thread;

        public LocalS3Server(string rootFolder, int port)
        {
            _root = Path.GetFullPath(rootFolder);
            Url = "http://127.0.0.1:" + port + "/";
            _listener.Prefixes.Add(Url);
        }

        public string Url { get; }

        public static void Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.WriteLine("Usage: LocalS3.exe <root folder> [port]");
                return;
            }
            using (var server = new LocalS3Server(args[0], args.Length > 1 ? int.Parse(args[1]) : 9000))
            {
                server.Start();
                Console.WriteLine("Serving " + args[0] + " at " + server.Url + "; press Enter to stop.");
                Console.ReadLine();
            }
        }

        public void Start()
        {
            _listener.Start();
            _thread = new Thread(() =>
            {
                while (_listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = _listener.GetContext(); }
                    catch (Exception) { return; }
                    try { Handle(context); }
                    catch (Exception e) { Error(context.Response, 500, "InternalError", e.Message); }
                    finally { context.Response.Close(); }
                }
            }) { IsBackground = true };
            _thread.Start();
        }

        public void Dispose()
        {
            if (_listener.IsListening) _listener.Stop();
            _listener.Close();
        }

        private void Handle(HttpListenerContext context)
        {
            var request = context.Request;
            var response = context.Response;
            string path = request.Url.AbsolutePath.TrimStart('/');
            int slash = path.IndexOf('/');
            string bucket = Uri.UnescapeDataString(slash < 0 ? path : path.Substring(0, slash));
            string key = slash < 0 ? "" : Uri.UnescapeDataString(path.Substring(slash + 1));
            string bucketFolder = Path.Combine(_root, bucket);
            if (bucket.Length == 0 || bucket.StartsWith(".") || !Directory.Exists(bucketFolder))
            {
                Error(response, 404, "NoSuchBucket", "The specified bucket does not exist.");
                return;
            }
            if (key.Length == 0)
            {
                if (request.HttpMethod == "GET") List(request, response, bucket, bucketFolder);
                else Error(response, 405, "MethodNotAllowed", "The specified method is not allowed against this resource.");
                return;
            }

            string file = Path.Combine(bucketFolder, key.Replace('/', Path.DirectorySeparatorChar));
            string metaFile = Path.Combine(_root, ".meta", bucket, key.Replace('/', Path.DirectorySeparatorChar));
            switch (request.HttpMethod)
            {
                case "PUT":
                    Put(request, response, file, metaFile);
                    break;
                case "DELETE":
                    if (File.Exists(file)) File.Delete(file);
                    if (File.Exists(metaFile)) File.Delete(metaFile);
                    response.StatusCode = 204;
                    break;
                case "GET":
                case "HEAD":
                    if (!File.Exists(file))
                    {
                        Error(response, 404, "NoSuchKey", "The specified key does not exist.", request.HttpMethod == "HEAD");
                        return;
                    }
                    byte[] content = File.ReadAllBytes(file);
                    response.ContentType = "application/octet-stream";
                    if (File.Exists(metaFile))
                    {
                        foreach (var line in File.ReadAllLines(metaFile))
                        {
                            int colon = line.IndexOf(':');
                            if (line.StartsWith("content-type:")) response.ContentType = line.Substring(colon + 1);
                            else response.AddHeader(line.Substring(0, colon), line.Substring(colon + 1));
                        }
                    }
                    response.AddHeader("ETag", ETag(content));
                    response.AddHeader("Last-Modified", File.GetLastWriteTimeUtc(file).ToString("R"));
                    response.ContentLength64 = content.Length;
                    if (request.HttpMethod == "GET") response.OutputStream.Write(content, 0, content.Length);
                    break;
                default:
                    Error(response, 405, "MethodNotAllowed", "The specified method is not allowed against this resource.");
                    break;
            }
        }

        private void List(HttpListenerRequest request, HttpListenerResponse response, string bucket, string bucketFolder)
        {
            string prefix = request.QueryString["prefix"] ?? "";
            bool urlEncoding = request.QueryString["encoding-type"] == "url";
            var xml = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\"?><ListBucketResult xmlns=\"http://s3.amazonaws.com/doc/2006-03-01/\">");
            xml.Append("<Name>" + SecurityElement.Escape(bucket) + "</Name><Prefix>" + SecurityElement.Escape(prefix) + "</Prefix><MaxKeys>1000</MaxKeys><IsTruncated>false</IsTruncated>");
            if (urlEncoding) xml.Append("<EncodingType>url</EncodingType>");
            var files = Directory.GetFiles(bucketFolder, "*", SearchOption.AllDirectories)
                .Select(f => new { File = f, Key = f.Substring(bucketFolder.Length + 1).Replace(Path.DirectorySeparatorChar, '/') })
                .Where(f => f.Key.StartsWith(prefix, StringComparison.Ordinal))
                .OrderBy(f => f.Key, StringComparer.Ordinal);
            foreach (var f in files)
            {
                byte[] content = File.ReadAllBytes(f.File);
                xml.Append("<Contents><Key>" + (urlEncoding ? Uri.EscapeDataString(f.Key) : SecurityElement.Escape(f.Key)) + "</Key>");
                xml.Append("<LastModified>" + File.GetLastWriteTimeUtc(f.File).ToString("yyyy-MM-ddTHH:mm:ss.fffZ") + "</LastModified>");
                xml.Append("<ETag>" + SecurityElement.Escape(ETag(content)) + "</ETag><Size>" + content.Length + "</Size><StorageClass>STANDARD</StorageClass></Contents>");
            }
            xml.Append("</ListBucketResult>");
            Write(response, 200, xml.ToString());
        }

        private static void Put(HttpListenerRequest request, HttpListenerResponse response, string file, string metaFile)
        {
            byte[] body;
            using (var memory = new MemoryStream())
            {
                request.InputStream.CopyTo(memory);
                body = memory.ToArray();
            }
            if ((request.Headers["x-amz-content-sha256"] ?? "").StartsWith("STREAMING-") || (request.Headers["Content-Encoding"] ?? "").Contains("aws-chunked"))
                body = DecodeChunks(body);

            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllBytes(file, body);
            var meta = new List<string> { "content-type:" + (request.ContentType ?? "application/octet-stream") };
            meta.AddRange(request.Headers.AllKeys.Where(h => h.StartsWith("x-amz-meta-", StringComparison.OrdinalIgnoreCase))
                .Select(h => h.ToLowerInvariant() + ":" + request.Headers[h]));
            Directory.CreateDirectory(Path.GetDirectoryName(metaFile));
            File.WriteAllLines(metaFile, meta);
            response.AddHeader("ETag", ETag(body));
            response.StatusCode = 200;
        }

        /// <summary>aws-chunked body: "hex-size[;chunk-signature=...]\r\n data \r\n" ... until a chunk of size 0 (trailers follow).</summary>
        private static byte[] DecodeChunks(byte[] body)
        {
            var result = new MemoryStream();
            int position = 0;
            while (position < body.Length)
            {
                int lineEnd = IndexOfCrLf(body, position);
                string header = Encoding.ASCII.GetString(body, position, lineEnd - position);
                int size = Convert.ToInt32(header.Split(';')[0].Trim(), 16);
                if (size == 0) break;
                result.Write(body, lineEnd + 2, size);
                position = lineEnd + 2 + size + 2;
            }
            return result.ToArray();
        }

        private static int IndexOfCrLf(byte[] data, int start)
        {
            for (int i = start; i < data.Length - 1; i++)
                if (data[i] == '\r' && data[i + 1] == '\n') return i;
            throw new InvalidDataException("Malformed aws-chunked body.");
        }

        private static string ETag(byte[] content)
        {
            using (var md5 = MD5.Create())
                return "\"" + string.Concat(md5.ComputeHash(content).Select(b => b.ToString("x2"))) + "\"";
        }

        private static void Error(HttpListenerResponse response, int status, string code, string message, bool headOnly = false)
        {
            if (headOnly) { response.StatusCode = status; return; }
            Write(response, status, "<?xml version=\"1.0\" encoding=\"UTF-8\"?><Error><Code>" + code + "</Code><Message>" + SecurityElement.Escape(message) + "</Message></Error>");
        }

        private static void Write(HttpListenerResponse response, int status, string xml)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(xml);
            response.StatusCode = status;
            response.ContentType = "application/xml";
            response.ContentLength64 = bytes.Length;
            response.OutputStream.Write(bytes, 0, bytes.Length);
        }
    }
}
