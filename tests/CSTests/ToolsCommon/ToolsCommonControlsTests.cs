/*
 * Shows DevExpress-based controls on real WinForms forms and checks three behaviours: spinning up
 * on the last price of the price editor, the integer mask of a spin edit, and a waiting control
 * that is disposed while animating. Tests that rely on timers pump messages with
 * Application.DoEvents in short sleeps instead of running a message loop.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using Xunit;

namespace CSTests.ToolsCommon
{
    /// <summary>011's controls on a shown form (needs an X display).</summary>
    public class ToolsCommonControlsTests
    {
        [Fact]
        public void SpinningUpOnTheLastPriceKeepsItSelected()
        {
            // The strategy optimizer's target price editor, set up as it sets it up, on its last price.
            var prices = new[] { new PriceData(0, 1.08), new PriceData(1, 1.085), new PriceData(2, 1.09) };
            using (var form = new Form())
            {
                var control = new SpinLookUpEditControl();
                form.Controls.Add(control);
                form.Show();
                // The editor starts on prices[2], the last item in the list, so spinning up has no
                // next price to move to.
                control.SetupSpinLookUpEditPrice(prices, prices[2], null, DoubleFormat.FourDecimalDigits);

                // The spin editor's first button steps up.
                var spinUp = control.Controls.OfType<SpinEdit>().Single().Controls.OfType<Control>()
                    .SelectMany(panel => panel.Controls.OfType<Button>()).First();
                spinUp.PerformClick();

                // The selection stays on index 2 and the edit value is the same PriceData
                // instance, not a new one.
                Assert.Equal(2, control.LookUpEdit.ItemIndex);
                Assert.Same(prices[2], control.GetEditValue<PriceData>());
            }
        }

        [Fact]
        public void IntegerFormatMasksASpinEditWithNoDecimals()
        {
            using (var edit = new SpinEdit())
            {
                EvtaTro.Tools.Common.UI.DevEx.Helpers.FormatHelper.SetSpinEditFormat(edit, DoubleFormat.Integer);

                // "n0" is the .NET numeric format with zero decimals.
                Assert.Equal("n0", edit.Properties.Mask.EditMask);
            }
        }

        [Fact]
        public void DisposingARunningWaitingControlStopsItsAnimation()
        {
            // A tool closing while it works disposes its running indicator (ForceHideWorking).
            using (var images = new ImageList())
            using (var form = new Form())
            {
                images.Images.Add(new Bitmap(16, 16));
                images.Images.Add(new Bitmap(16, 16));
                // Two blank frames at a 10 ms refresh rate are enough for the animation to set a
                // background image.
                var control = new WaitingControl { imgList = images, refreshRate = 10 };
                form.Controls.Add(control);
                form.Show();
                try
                {
                    control.StartAnimation();
                    // Waits up to ten seconds, pumping messages, for the first frame to appear
                    // before the test goes on.
                    var until = DateTime.Now.AddSeconds(10);
                    while (control.BackgroundImage == null && DateTime.Now < until)
                    {
                        Application.DoEvents();
                        Thread.Sleep(10);
                    }
                    Assert.NotNull(control.BackgroundImage);

                    control.Dispose();
                    // The image is cleared after Dispose; if the animation were still running, a
                    // later tick would set it again.
                    control.BackgroundImage = null;
                    // Thirty pumps of about 10 ms each give a 10 ms timer many chances to fire.
                    for (var i = 0; i < 30; i++)
                    {
                        Application.DoEvents();
                        Thread.Sleep(10);
                    }
                    Assert.Null(control.BackgroundImage);
                }
                finally
                {
                    // Stops the animation even when an assertion fails.
                    control.StopAnimation();
                }
            }
        }
    }
}
