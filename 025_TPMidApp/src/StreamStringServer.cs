using System;
using System.Linq;
using System.Text;
using System.IO.Pipes;

namespace TPMidApp
{
    /// <summary>
    /// Sends and receives UTF-16 strings over the pipe, one length-prefixed string at a time.
    /// </summary>
    public class StreamStringServer
    {
        private NamedPipeServerStream ioStream;
        private UnicodeEncoding streamEncoding;

        public StreamStringServer(NamedPipeServerStream ioStream)
        {
            this.ioStream = ioStream;
            streamEncoding = new UnicodeEncoding();
        }

        public string ReadString()
        {
            // Each string is preceded by its length in bytes, so the same framing works where
            // the pipe has no message mode.
            int len = BitConverter.ToInt32(ReadBytes(4), 0);
            return streamEncoding.GetString(ReadBytes(len));
        }

        private byte[] ReadBytes(int count)
        {
            byte[] inBuffer = new byte[count];
            int read = 0;
            while (read < count)
            {
                int n = ioStream.Read(inBuffer, read, count - read);
                if (n == 0)
                {
                    throw new System.IO.IOException("The pipe was closed before the whole message arrived");
                }
                read += n;
            }
            return inBuffer;
        }

        public int WriteString(string outString)
        {
            byte[] outBuffer = streamEncoding.GetBytes(outString);
            int len = outBuffer.Length;
            ioStream.Write(BitConverter.GetBytes(len), 0, 4);
            ioStream.Write(outBuffer, 0, len);
            ioStream.Flush();
            // The returned count is the text's byte count plus two, not the bytes written.
            return outBuffer.Length + 2;
        }
    }
}
