/*
 * Starts the BOEMax integration by reading the command-line arguments to decide between creating
 * an inbound BOEMax WBS (the default) and pushing data out to BOEMax. The first argument
 * containing "tpmap" is parsed by GenXmlHandlerFactory. Its launch mode decides whether that
 * argument becomes the target file, and its external product name decides the direction. Both
 * branches build a manager, give it to the estimate-selection view model, block on the modal
 * window, and then act on the chosen estimate name. Any exception is shown in a message box.
 */
namespace BOEMaxInt
{
    using System;
    using System.Data;
    using System.Windows;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Main App for the BOEMax integration
    /// </summary>
    public partial class App : Application
    {
        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);
            MainWindow appWin = new MainWindow();
            try
            {
   
                // Stays empty unless the launch mode is TargetInOutModule, and is then passed
                // as-is to SetTargetFile and PushDataToBOEMax.
                string loadFileName = string.Empty;

                List<string> tempList = new List<string>(e.Args);
                // With no arguments, or no argument containing "tpmap", this stays true and the
                // inbound branch runs.
                bool pull = true;

                if (tempList.Count() > 0)
                {
                    // Contains is a case-sensitive substring match anywhere in the argument, and
                    // only the first match is used.
                    var searchList = tempList.Where(x => x.Contains("tpmap"));
                    if (searchList.Count() > 0)
                    {
                        var temp = LaunchPadUtility.GenXmlHandlerFactory.GetLoadTypeAndFile(searchList.First());

                        if (temp.curLaunchMode == LaunchPadUtility.LaunchInfo.LaunchMode.TargetInOutModule)
                        {
                            loadFileName = searchList.First();
                        }

                        if (temp.CurExternalProduct.Name == "ExportToBOEMax")
                        {
                            pull = false;
                        }
                    }
                }

                if (pull == true)
                {
                    BL.BOEMaxEstimateManager manager = new BL.BOEMaxEstimateManager();
                    manager.SetRunMode("Prod");
                    manager.SetTargetFile(loadFileName);
                    // The view model constructor already sends credentials to the manager and
                    // fetches the estimate list, so run mode and target file are set before it.
                    BOEMaxInt.ViewModel.SelectEstimateViewModel outViewMod = new BOEMaxInt.ViewModel.SelectEstimateViewModel(manager, "demo.user", "<password>");

                    appWin.DataContext = outViewMod;
                    // ShowDialog blocks until the window closes, so the selection read below is
                    // final.
                    appWin.ShowDialog();

                    manager.SetBOEMaxCredentials("demo.user", "<password>");
                    // The selection comes from the view model, not the window's SelectedEstimate,
                    // and is an empty string when no valid row was chosen.
                    manager.SetSelectedEstimate(outViewMod.GetSelectedEstimate());

                    manager.CreateInboundBOEMaxWbs();
                }
                else
                {
                    BL.BOEMaxEstimateManager manager = new BL.BOEMaxEstimateManager();
                    manager.SetRunMode("Prod");
                    manager.SetTargetFile(loadFileName);
                    BOEMaxInt.ViewModel.SelectEstimateViewModel outViewMod = new BOEMaxInt.ViewModel.SelectEstimateViewModel(manager, "demo.user", "<password>");


                    appWin.DataContext = outViewMod;
                    appWin.ShowDialog();

                    manager.SetBOEMaxCredentials("demo.user", "<password>");
                    manager.SetSelectedEstimate(outViewMod.GetSelectedEstimate());

                    manager.PushDataToBOEMax(loadFileName, outViewMod.GetSelectedEstimate());
                }

                
            }
            catch (Exception ex)
            {
                // ex.ToString() shows the type, message and stack trace.
                MessageBox.Show(ex.ToString());
            }



        }
    }

}
