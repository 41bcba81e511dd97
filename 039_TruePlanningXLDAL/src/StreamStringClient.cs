using System;
using System.IO;
using System.Text;

namespace TruePlanningXLDAL
{
    /// <summary>
    /// The client half of TPMidApp's StreamStringServer: sends and receives UTF-16 strings over
    /// the pipe, each one preceded by its length in bytes.
    /// </summary>
    public class StreamStringClient
    {
        private Stream ioStream;
        private UnicodeEncoding streamEncoding;

        public StreamStringClient(Stream ioStream)
        {
            this.ioStream = ioStream;
            streamEncoding = new UnicodeEncoding();
        }

        public string ReadString()
        {
            int len = BitConverter.ToInt32(ReadBytes(4), 0);
            return streamEncoding.GetString(ReadBytes(len));
        }

        public int WriteString(string outString)
        {
            byte[] outBuffer = streamEncoding.GetBytes(outString);
            ioStream.Write(BitConverter.GetBytes(outBuffer.Length), 0, 4);
            ioStream.Write(outBuffer, 0, outBuffer.Length);
            ioStream.Flush();
            return outBuffer.Length;
        }

        private byte[] ReadBytes(int count)
        {
            byte[] buffer = new byte[count];
            int read = 0;
            while (read < count)
            {
                int n = ioStream.Read(buffer, read, count - read);
                if (n == 0)
                {
                    throw new IOException("The pipe was closed before the whole message arrived");
                }
                read += n;
            }
            return buffer;
        }
    }
}
