using System;
using System.Linq;
using System.Text;
using System.IO.Pipes;

namespace TPMidApp
{
    /// <summary>
    /// Sends and receives UTF-16 strings over a message-mode pipe, one string per message.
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

            int bytesizemessage = 1000;
            string retVal = "";

            StringBuilder sb = new StringBuilder();

            do
            {
                byte[] inBuffer = new byte[bytesizemessage];
                // The byte count returned by Read is ignored; the whole buffer is decoded and
                // trailing NULs are trimmed, which also drops real trailing U+0000 characters.
                ioStream.Read(inBuffer, 0, inBuffer.Length);
                string outString = streamEncoding.GetString(inBuffer);
                outString = outString.TrimEnd('\0');
                sb.Append(outString);
                Array.Clear(inBuffer, 0, inBuffer.Length);
            } while (!ioStream.IsMessageComplete);
            retVal = sb.ToString();
            return retVal;
        }

        public int WriteString(string outString)
        {
            byte[] outBuffer = streamEncoding.GetBytes(outString);
            int len = outBuffer.Length;
            ioStream.Write(outBuffer, 0, len);
            ioStream.Flush();
            // The returned count is two more than the bytes actually written.
            return outBuffer.Length + 2;
        }
    }
}
