/*
 * Windows desktop helpers. RunShell starts a program through the shell and can wait for it,
 * turning a timeout or a non-zero exit code into an exception. RunSysInfo launches the system
 * information tool from a folder found in the registry. The image helpers work on buttons and
 * picture boxes, scaling a bitmap by the control's horizontal DPI divided by 96. SetButtonImage
 * first resizes the image to the requested logical size and then scales it through ScaleImage.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using Microsoft.Win32;

namespace TPDotNetDll
{
    public static class Utility
    {
        /// <summary>
        /// Extension form of Image.SetButtonImage, as GalvaNo calls it (with using static TPDotNetDll.Utility).
        /// </summary>
        public static void SetButtonImage(this Button button, System.Drawing.Image imgToResize, Size size)
        {
            // Lets callers write button.SetButtonImage(...) while the work stays in the nested
            // Image class.
            Image.SetButtonImage(button, imgToResize, size);
        }

        public static void RunShell(string directory, string fileName, bool waitForExit, bool hideWindow, string argList)
        {
            var windowStyle = System.Diagnostics.ProcessWindowStyle.Normal;
            if (hideWindow)
            {
                windowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
            }
            // The shell looks for fileName in directory first; Mono's shell start looks only in the current one.
            if (File.Exists(Path.Combine(directory, fileName))) fileName = Path.Combine(directory, fileName);

            // UseShellExecute lets fileName be a document, or a program found on the search path;
            // the working directory gets a trailing separator unless it is empty.
            var process = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(fileName, argList)
            {
                CreateNoWindow = false,
                UseShellExecute = true,
                WindowStyle = windowStyle,
                WorkingDirectory = directory == System.String.Empty ? System.String.Empty : directory + Path.DirectorySeparatorChar
            });
            // With shell execution, Process.Start can return null when no new process is started,
            // so that case becomes an exception.
            if (process == null)
            {
                throw new System.ApplicationException("Error in RunShell " + fileName + argList);
            }
            else
            {
                if (waitForExit)
                {
                    // The limit is 3,600,000 ms, one hour. Without waiting, the method returns at
                    // once and the exit code is never checked.
                    if (!process.WaitForExit(3600000))
                    {
                        throw new System.ApplicationException("Timeout ( >1 hr. ) in RunShell " + process.StartInfo.FileName + process.StartInfo.Arguments);
                    }
                    else
                    {
                        var exitCode = process.ExitCode;
                        if (exitCode != 0)
                        {
                            throw new System.ApplicationException("Error " + exitCode + " in RunShell " + process.StartInfo.FileName + process.StartInfo.Arguments);
                        }
                    }
                }
            }
        }

        public static void RunSysInfo()
        {
            string startFolder = System.String.Empty;

            // First, we open HKLM\Software\Microsoft\Shared Tools\MSInfo to look for the Path value
            object oTemp = null;

            // The MSInfo key's Path value is tried first; only when it is missing is the MSInfo
            // value under Shared Tools Location read.
            RegistryKey legacyRegKey = Registry.LocalMachine;
            if (legacyRegKey != null)
            {
                legacyRegKey = legacyRegKey.OpenSubKey(@"Software\Microsoft\Shared Tools\MSInfo");
                if (legacyRegKey != null)
                    oTemp = legacyRegKey.GetValue(@"Path");

                // If not valid Path value, we open HKLM\Software\Microsoft\Shared Tools Location to find true path
                if (oTemp == null)
                {
                    legacyRegKey = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\Shared Tools Location");
                    if (legacyRegKey != null)
                    {
                        oTemp = legacyRegKey.GetValue(@"MSInfo");
                        if (oTemp != null)
                            startFolder = oTemp.ToString();
                    }
                }
                else
                    startFolder = oTemp.ToString();

                // We found the path, we open it
                if (startFolder != System.String.Empty)
                {
                    try
                    {
                        FileInfo fi = new FileInfo(startFolder);
                        // The registry value must name an existing file; otherwise nothing runs.
                        // Its folder, the text before the last backslash, becomes the working
                        // directory, so 'C:\Tools\msinfo32.exe' gives 'C:\Tools'.
                        if (fi.Exists)
                        {
                            int i = startFolder.LastIndexOf(@"\");
                            startFolder = startFolder.Substring(0, i);
                            RunShell(startFolder, "MSInfo32.exe", true, false, "-d"); // Wait for msinfo32.exe to exit
                        }
                    }
                    catch (ArgumentException)
                    {
                        // FileInfo throws ArgumentException for malformed path text; that case
                        // ends the method without running anything.
                        startFolder = System.String.Empty;
                    }
                }

            }
        }

        public class Image
        {
            /// <summary>
            /// Determines whether two image objects have same image
            /// </summary>
            /// <param name="a">The first image.</param>
            /// <param name="b">The second image.</param>
            public static bool CompareImage(System.Drawing.Image a, System.Drawing.Image b)
            {
                // Each image is saved in its own raw format and the bytes are compared, so the
                // same pixels stored in different formats or with different metadata compare
                // unequal.
                byte[] bytesA;
                using (MemoryStream stream = new MemoryStream())
                {
                    a.Save(stream, a.RawFormat);
                    bytesA = stream.ToArray();
                }

                byte[] bytesB;
                using (MemoryStream stream = new MemoryStream())
                {
                    b.Save(stream, b.RawFormat);
                    bytesB = stream.ToArray();
                }

                return bytesA.SequenceEqual(bytesB);
            }

            /// <summary>
            /// Resize both image and set button image
            /// </summary>
            /// <param name="button">The button.</param>
            /// <param name="imgToResize">The img to resize.</param>
            /// <param name="size">The size.</param>
            public static void SetButtonImage(Button button, System.Drawing.Image imgToResize, Size size)
            {
                if (button == null || imgToResize == null) return;
                // The image is first resized to the requested logical size, then scaled again for
                // the button's DPI.
                button.Image = new Bitmap(imgToResize, size);
                AdjustButtonImageSize(button, GetDpiScale(button).Value);
            }

            public static void AdjustButtonImageSize(ButtonBase button, float dpiScale = -1.0f)
            {
                var img = button.Image;
                if (img == null) return;
                // -1 means no scale was given, so the DPI is read from the button itself. For
                // example, 144 DPI gives 1.5, and a 16x16 image becomes 24x24.
                if (dpiScale == -1.0f)
                {
                    dpiScale = GetDpiScale(button).Value;
                }
                button.Image = ScaleImage(img, dpiScale);
            }

            public static void AdjustPictureBoxSize(PictureBox pictureBox, float dpiScale = -1.0f)
            {
                if (pictureBox.Image == null) return;
                if (dpiScale == -1.0f)
                {
                    dpiScale = GetDpiScale(pictureBox).Value;
                }

                // An AutoSize picture box keeps its image unscaled.
                if (pictureBox.SizeMode != PictureBoxSizeMode.AutoSize)
                {
                    pictureBox.Image = ScaleImage(pictureBox.Image, dpiScale);
                }
            }

            private static bool CloseToOne(float dpiScale)
            {
                return Math.Abs(dpiScale - 1.0f) < .001;
            }

            private static Lazy<float> GetDpiScale(Control control)
            {
                // A new Lazy is created on each call, and every caller reads Value at once, so it
                // only defers creating the Graphics object until then.
                return new Lazy<float>(() =>
                {
                    using (Graphics g = control.CreateGraphics())
                    {
                        return g.DpiX / 96.0f;
                    }
                });
            }

            private static System.Drawing.Image ScaleImage(System.Drawing.Image image, float dpiScale)
            {
                var newSize = ScaleSize(image.Size, dpiScale);
                var scaledImage = new Bitmap(newSize.Width, newSize.Height);
                using (var g = Graphics.FromImage(scaledImage))
                {
                    var interpolationMode = InterpolationMode.HighQualityBicubic;
                    // From twice the base DPI upward, nearest neighbour keeps pixel edges hard
                    // instead of smoothing them as bicubic would.
                    if (dpiScale >= 2.0f)
                    {
                        interpolationMode = InterpolationMode.NearestNeighbor;
                    }

                    g.InterpolationMode = interpolationMode;

                    g.DrawImage(image, new Rectangle(new Point(), newSize));
                }
                return scaledImage;
            }

            private static Size ScaleSize(Size size, float scale)
            {
                // Each side is truncated toward zero: 15 px at scale 1.25 gives 18, not 19.
                return new Size((int)(size.Width * scale), (int)(size.Height * scale));
            }
        }
    }
}
