/*
 * Wires a DotNetZip-based zip handler, the current XML handler and an Excel accessor into a
 * QDVHandler, using the executable's base directory as the app path. It then hands the
 * command-line arguments to that handler.
 */
using System;
using System.Linq;
using LaunchPadUtility;

namespace QDVInt
{
    class Program
    {
        static void Main(string[] args)
        {
            IZipHandler _zipHandler = ZipHandlerFactory.GetZipHandler(ZipHandlerFactory.HandlerType.DotNetZip);
            IGenXmlHandler _xmlHandler = GenXmlHandlerFactory.GetCurrentHandler();
            IExcelAccess _excelHandler = new ExcelAccess();
            QDVHandler qdvHandler = new QDVHandler(_xmlHandler, _zipHandler,_excelHandler, AppDomain.CurrentDomain.BaseDirectory);
            qdvHandler.ProcessArgs(args.ToList(), AppDomain.CurrentDomain.BaseDirectory);
        }
    }
}
