/*
 * Runs clsBoot.Main on its own STA thread, closes the first window it opens through that thread,
 * then checks that Main ends and how the named global mutex behaves.
 */
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace XamMenu2010.Tests
{
    public class clsBootTests
    {
        private static Thread StartMain()
        {
            var main = new Thread(clsBoot.Main);
            // Windows Forms needs a single-threaded apartment on the thread that shows forms.
            main.SetApartmentState(ApartmentState.STA);
            main.Start();
            return main;
        }

        private static Form WaitForForm()
        {
            // Polls up to 200 times at 50 ms, about ten seconds, returning the first open form or
            // null.
            for (int i = 0; i < 200; i++)
            {
                Thread.Sleep(50);
                foreach (Form form in Application.OpenForms)
                {
                    return form;
                }
            }
            return null;
        }

        [Fact]
        public void MainOpensTheMenuAndReleasesTheMutexWhenItCloses()
        {
            Thread main = StartMain();

            Form menu = WaitForForm();
            Assert.IsType<frmMenu>(menu);
            Assert.Equal("Xam2010起動メニュー", menu.Text);

            // The form belongs to Main's thread, so closing goes through Invoke.
            menu.Invoke((MethodInvoker)menu.Close);
            Assert.True(main.Join(10000));
            using (var mutex = new Mutex(false, "Global\\Xam2010Menu"))
            {
                // A zero timeout succeeds only if Main released the mutex.
                Assert.True(mutex.WaitOne(0, false));
                mutex.ReleaseMutex();
            }
        }

        [Fact]
        public void MainShowsTheErrorAndEndsWhileAnotherMenuHoldsTheMutex()
        {
            // Owned from the start, so Main finds the mutex taken.
            using (var mutex = new Mutex(true, "Global\\Xam2010Menu"))
            {
                Thread main = StartMain();

                Form box = WaitForForm();
                Assert.NotNull(box);
                Assert.Equal("エラー", box.Text);

                box.Invoke((MethodInvoker)box.Close);
                Assert.True(main.Join(10000));
                mutex.ReleaseMutex();
            }
        }
    }
}
