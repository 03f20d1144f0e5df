/*
 * Checks HIconToIcon's NativeIcontoIcon, which gives a file's 32×32 and 16×16 icons (here those of
 * /bin/sh), and checks that setting IconView.Icon repaints the view, counted through an OnPaint
 * override.
 */
using System.Drawing;
using System.Windows.Forms;
using HIconToIcon;
using Xunit;

public class NativeIcontoIconTests
{
    [Fact]
    public void GivesTheFilesLargeAndSmallIcon()
    {
        var icons = new NativeIcontoIcon("/bin/sh");

        Assert.Equal(new Size(32, 32), icons.NetIcon.Size);
        Assert.Equal(new Size(16, 16), icons.NetIconSmall.Size);
    }

    class CountingView : IconView
    {
        public int Paints;
        protected override void OnPaint(PaintEventArgs e) { Paints++; base.OnPaint(e); }
    }

    [Fact]
    public void IconViewRepaintsWhenTheIconChanges()
    {
        using (var form = new Form())
        {
            var view = new CountingView { Size = new Size(32, 32) };
            form.Controls.Add(view);
            form.Show();
            Application.DoEvents();
            // Lets the first paint finish, so the count taken next is settled before the icon
            // changes.
            view.Update();
            int before = view.Paints;

            view.Icon = new NativeIcontoIcon("/bin/sh").NetIcon;
            // Paints now any area the Icon setter invalidated, instead of on a later pass of the
            // loop.
            view.Update();

            Assert.True(view.Paints > before);
        }
    }
}
