using System;
using System.Drawing;
using System.Windows.Forms;
using Xunit;
using static TPDotNetDll.Utility;

namespace TPDotNetDll.Tests
{
    public class UtilityTests
    {
        [Fact]
        public void RunShellWaitsForTheProgramAndReportsItsExitCode()
        {
            string folder = TestEnvironment.NewFolder("shell");
            Utility.RunShell(folder, "sh", true, true, "-c \"echo done > out.txt\"");
            Assert.Equal("done", System.IO.File.ReadAllText(System.IO.Path.Combine(folder, "out.txt")).Trim());
            var error = Assert.Throws<ApplicationException>(() => Utility.RunShell("", "sh", true, true, "-c \"exit 3\""));
            Assert.StartsWith("Error 3 in RunShell", error.Message);
        }

        [Fact]
        public void ImageHelpersScaleAndCompareImages()
        {
            using (var button = new Button())
            using (var source = new Bitmap(32, 32))
            {
                // The extension form that GalvaNo calls: resized to 16x16, then scaled by the control's DPI.
                button.SetButtonImage(source, new Size(16, 16));
                float scale;
                using (var g = button.CreateGraphics()) scale = g.DpiX / 96.0f;
                Assert.Equal(new Size((int)(16 * scale), (int)(16 * scale)), button.Image.Size);

                Utility.Image.AdjustButtonImageSize(button, 2.0f);
                Assert.Equal(new Size((int)(32 * scale), (int)(32 * scale)), button.Image.Size);

                using (var box = new PictureBox { Image = new Bitmap(10, 10), SizeMode = PictureBoxSizeMode.AutoSize })
                {
                    Utility.Image.AdjustPictureBoxSize(box, 3.0f);
                    Assert.Equal(new Size(10, 10), box.Image.Size);
                    box.SizeMode = PictureBoxSizeMode.Normal;
                    Utility.Image.AdjustPictureBoxSize(box, 1.25f);
                    Assert.Equal(new Size(12, 12), box.Image.Size);
                }
            }

            using (var a = new Bitmap(4, 4))
            using (var b = new Bitmap(4, 4))
            {
                Assert.True(Utility.Image.CompareImage(a, b));
                b.SetPixel(1, 1, Color.Red);
                Assert.False(Utility.Image.CompareImage(a, b));
            }
        }
    }
}
