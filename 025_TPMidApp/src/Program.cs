/*
 * Starts the pipe server on the name given as first command-line argument, or "TPPipeServer" when
 * none is given, and blocks until a CLOSE request.
 */
using System;

namespace TPMidApp
{
    internal static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            string pipeID = "TPPipeServer";
            // Element 0 is the executable path, so the pipe name is element 1.
            string[] args = System.Environment.GetCommandLineArgs();
            if (args.Length > 1)
            {
                pipeID = args[1].ToString();
            }

            PipeServer myPipe = new PipeServer();
            myPipe.Run(pipeID);

        }
    }
}
