namespace LaunchPadUtility
{
    /// <summary>
    /// How the mapper was launched: the mode, the map file it was started with, the target file
    /// of the outside product and that product's description.
    /// </summary>
    public class LaunchInfo
    {
        public enum LaunchMode
        {
            Undefined,
            NormalLaunch,
            CommandLine,
            NewFile,
            FileOpened,
            FileOpenedInOnly,
            AutoLaunch,
            AutoLaunchMap,
            Extract,
            ExternalImport,
            ExternalViewer,
            ExternalDump,
            ExternalProduct,
            ExternalProductSave,
            ExternalFileLaunch,
            MapToExternalProduct,
            MapFromExternalProduct,
            LaunchWithTemplate,
            LaunchWithoutTemplate,
            PassInTPWBSandPBS,
            PassOutTPWBS,
            PassOutTPWBSandPBS,
            PassOutTPWBSandPBSandPerformOutput,
            PatternDialogLaunch,
            MSPIntegration,
            TargetInOutModule,
            QDVTPMLoad,
            TPMSaveToTPM
        }

        public LaunchMode curLaunchMode;

        public string LaunchFileName;

        public string TargetFile;

        public ExternalProduct CurExternalProduct;

        public LaunchInfo()
        {
            Reset();
        }

        public LaunchInfo(LaunchMode mode, string launchFileName, string targetFile, ExternalProduct product)
        {
            curLaunchMode = mode;
            LaunchFileName = launchFileName;
            TargetFile = targetFile;
            CurExternalProduct = product;
        }

        public LaunchInfo(LaunchMode mode, string launchFileName)
            : this(mode, launchFileName, string.Empty, new ExternalProduct())
        {
        }

        public LaunchInfo(LaunchInfo inLI)
        {
            curLaunchMode = inLI.curLaunchMode;
            LaunchFileName = inLI.LaunchFileName;
            TargetFile = inLI.TargetFile;
            CurExternalProduct = new ExternalProduct(inLI.CurExternalProduct);
        }

        public void Reset()
        {
            curLaunchMode = LaunchMode.Undefined;
            LaunchFileName = string.Empty;
            TargetFile = string.Empty;
            CurExternalProduct = new ExternalProduct();
        }
    }
}
