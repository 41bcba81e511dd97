/*
 * Wraps a breakdown tree node for display, exposing its name, icon, highlight colours and the
 * loaded project's path and version. FillFromProject or FillWithTestData builds a node tree from a
 * flat element list and makes it the root. LoadChildren then wraps each child in a new view model
 * that shares the same engine and tree interfaces, and recurses through the constructor. Load
 * errors go to the engine as a message.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Win32;
using System.Diagnostics;
using TrueViewerDomain;
using TrueViewerViewModels.Interfaces;

namespace TrueViewerViewModels
{
    public class PbsTreeViewModel : TreeViewItemViewModel
    {

        #region new design
        /// <summary> The engine class--Call it to do any main line work
        /// </summary>
        IGuiEngine myEng = null;

        /// <summary> Pointer to the PbsTreeControl to do any work needed
        /// </summary>
        IPbsTree myTree = null;

        #endregion new design

        /// <summary>
        /// The node every display property reads from; it must be set by the main constructor or a
        /// Fill method before those properties are used.
        /// </summary>
        PbsTreeBase _pbsTreeBase;


        /// <summary>
        /// name stored by PbsTreeNode
        /// </summary>
        public string Name
        {
            get
            {
                return _pbsTreeBase.Name;
            }
        }

        /// <summary>
        /// Path of the loaded project file, set only by FillFromProject and null until then.
        /// </summary>
        string tpFileName;
        public string ProjectName
        {
            get
            {
                return tpFileName;
            }
        }

        /// <summary>Get the image based on the key name(i.e. DefinitionName). If there is no key name
        /// then Folder.png will be used
        /// </summary>
        public string ImageName
        {
            get
            {
                // For example, DefinitionName "Definition_3" gives \Images\Definition_3_small.png,
                // while a null or empty one falls back to \Images\Folder.png.
                string imageName = "Folder.png";
                if (!string.IsNullOrEmpty(_pbsTreeBase.DefinitionName))
                {
                    imageName = _pbsTreeBase.DefinitionName + "_small.png";
                }

                return @"\Images\" + imageName;
            }
        }

        string tpVersion;
        /// <summary>Get the version text of the loaded project
        /// </summary>
        public string VersionDescription
        {
            get
            {
                // Before a project is loaded tpVersion is null, so this returns just "Version: ".
                return @"Version: " + tpVersion;
            }
        }

        /// <summary>Constructor for trimmed based version
        /// </summary>
        /// <param name="inBase"></param>
        /// <param name="inEng"></param>
        /// <param name="inTree"></param>
        public PbsTreeViewModel(PbsTreeBase inBase, IGuiEngine inEng, IPbsTree inTree)
        {
            _pbsTreeBase = inBase;
            myEng = inEng;
            myTree = inTree;

            // Each child's constructor loads its own children, so the full subtree exists once
            // this constructor returns.
            LoadChildren(); //uses _pbsTreeBase
        }

        /// <summary>Constructor for testing and graph based testing
        /// </summary>
        public PbsTreeViewModel()
        { }

        public bool IsHighlighted
        {
            get
            {
                return _pbsTreeBase.IsHighlight;
            }
        }

        /// <summary>
        /// Highlighted nodes show white text on SteelBlue and all others show black on white,
        /// matching ForeColor.
        /// </summary>
        public string BackColor
        {
            get
            {
                string backColor = "White";
                if (_pbsTreeBase.IsHighlight)
                {
                    backColor = "SteelBlue";
                }

                return backColor;
            }
        }

        public string ForeColor
        {
            get
            {
                string foreColor = "Black";
                if (_pbsTreeBase.IsHighlight)
                {
                    foreColor = "White";
                }

                return foreColor;
            }
        }

        /// <summary>
        /// Replaces the interface on this node only; child view models already built keep the one
        /// they were given.
        /// </summary>
        public void SetPbsTreeInterface(IPbsTree inTree)
        {
            myTree = inTree;
        }

        protected override void LoadChildren()
        {
            foreach (PbsTreeBase pb in _pbsTreeBase.GetChildren())
            {
                PbsTreeViewModel pbvm = new PbsTreeViewModel(pb, myEng, myTree);
                this.Children.Add(pbvm);
            }
        }

        public void SetGuiEngine(IGuiEngine inEng)
        {
            myEng = inEng;
        }

        /// <summary>
        /// Builds a tree of cnt elements numbered from start. Indents run 0 to 5 and then cycle 1
        /// to 5, so only the first element sits at indent 0; for example, start 0 and cnt 8 give
        /// indents 0,1,2,3,4,5,1,2.
        /// </summary>
        public void FillWithTestData(int start, int cnt)
        {
            PbsElementList pbsele = new PbsElementList();


            int indentCnt = 0;

            for (int i = start; i < start + cnt; i++)
            {
                PbsElement element3 = new PbsElement();
                element3.Name = i.ToString();
                element3.DefinitionName = "Definition_" + i.ToString();

                element3.Order = i;
                if (indentCnt > 5)
                {
                    indentCnt = 1;
                }

                element3.Indent = indentCnt;
                pbsele.eleList.Add(element3);

                indentCnt++;
            }

            pbsele.SetIsParent(); //mark wether the PbsElements are parents
            PbsTreeNode root = new PbsTreeNode(pbsele.eleList.First());

            root.BuildTree(pbsele);

            _pbsTreeBase = root; //this is the root
            LoadChildren();

        }

        /// <summary>
        /// Returns false and reports the exception text through the engine when the list cannot be
        /// loaded or no tree interface is set.
        /// </summary>
        public bool FillFromProject(string tpprjFileName, List<int> hightlighRows)
        {

            PbsElementList eleListIntAll;
            try
            {
                eleListIntAll = new TPProject().GetPbsFromTpprj(tpprjFileName);

                if (eleListIntAll == null)
                {
                    throw new Exception("Unable to load project. Only projects from TruePlanning 2014.2 and 2016.0 are supported. Projects from older versions of TruePlanning can be upgraded through TruePlanning.");
                }

                // The version comes from the first loaded element, read before Top is inserted
                // ahead of it.
                tpVersion = eleListIntAll.eleList[0].Version;

                //enable the tpuru menu item
                bool enable = true;
                if (myTree == null)
                {
                    throw new Exception("Interface to PbsTree control not set");
                }
                myTree.EnableLaunchTruePlanning(enable);

                // Inserted at index 0, this element is the one passed to the root PbsTreeNode
                // below, giving the project's elements a single named root.
                PbsElement ele = new PbsElement();
                ele.Order = -1;
                ele.Indent = -1;
                ele.Name = "Top";
                ele.DefinitionName = "Top";

                eleListIntAll.eleList.Insert(0, ele);

                tpFileName = tpprjFileName;
                if (eleListIntAll.eleList.Count() == 0)
                {
                    return false;
                }

                eleListIntAll.SetIsParent(); //mark wether the PbsElements are parents
                eleListIntAll.SetHighlight(hightlighRows);
                PbsTreeNode root = new PbsTreeNode(eleListIntAll.eleList.First());

                root.BuildTree(eleListIntAll);

                _pbsTreeBase = root; //this is the root
                LoadChildren();
            }
            catch (Exception ex)
            {
                // The full exception text, stack trace included, is shown; with no engine set it
                // is dropped.
                SendMsg(ex.ToString());
                return false;
            }

            return true;
        }

        /// <summary>
        /// Reads the install directory from a current-user registry key and starts the planner
        /// there. The project path is quoted so that a path with spaces arrives as one argument. A
        /// missing key throws instead of reporting through the engine.
        /// </summary>
        public void LaunchTP()
        {
            RegistryKey regKey = Registry.CurrentUser.OpenSubKey(@"Software\PRICE Systems\TruePlanning_16_4");
            if (regKey == null)
            {
                throw new Exception("TruePlanning does not appear to be installed properly: registry entry to locate database not found.");
            }
            string regKeyValue = regKey.GetValue("InstallDir").ToString();

            string fullArgString = "\"" + tpFileName + "\"";
            ProcessStartInfo psi = new ProcessStartInfo("TruePlanner.exe", fullArgString);
            psi.WorkingDirectory = regKeyValue;
            var process = Process.Start(psi);
        }

        public void CopyPath()
        {
            myEng.CopyToClipboard(ProjectName);
        }

        private void SendMsg(string msg)
        {
            if (myEng != null)
            {
                myEng.DisplayMsg(msg);
            }
        }

    }
}
