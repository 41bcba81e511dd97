/*
 * Keeps image bytes in memory, keyed by name. The factory returns a new, empty handler on each
 * call. CreateAndFillImageCache gets a bridge from TPBridgeFactory, gives it the log, passes this
 * handler to its UpdateImages and logs before and after.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Interop;
using LaunchPadUtility;
using EMViewerLib.Domain;

namespace EMViewerLib.DAL
{
    public static class ImageHandlerFactory
    {
        public static IImageHandler GetImageHandler()
        {
            return new ImageHandler();
        }
    }

    public class ImageHandler:IImageHandler
    {
        private const string PackUrl = "pack://siteoforigin:,,,/";
        private const string FolderImgFileName = "Folder.png";
        private const string ImageDirectoryName = "TestImageDeux";

        /// <summary>
        /// SaveImage keeps the first bytes stored under each name and ignores any later bytes for
        /// that name.
        /// </summary>
        private SortedDictionary<string, Byte[]> imgData;

        public ImageHandler()
        {
            imgData = new SortedDictionary<string, byte[]>();
        }

        public void CreateAndFillImageCache(IStringMapper inSM, IEMVLog inLog)
        {
            inLog.AddMessage("ImageHandler.CreateAndFillImageCache Starting");
            ITruePlanningBridge theBridge = TPBridgeFactory.GetTPBridge(inSM,inLog);
            theBridge.SetLog(inLog);
            inLog.AddMessage("Just created TP bridge");
            theBridge.UpdateImages(this);
            inLog.AddMessage("ImageHandler.CreateAndFillImageCache complete");
        }

        public byte[] GetImageData(string name)
        {
            // Unknown names fall back to the "Folder" entry, and if that entry was never saved,
            // the indexer throws KeyNotFoundException.
            if (!imgData.ContainsKey(name))
                name = "Folder";

            return imgData[name];
        }
        public void SaveImage(byte[] data, string name)
        {
            if(!imgData.ContainsKey(name))
                imgData.Add(name,data);
        }
    }
}
