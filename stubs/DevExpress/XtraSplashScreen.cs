// Stand-in for DevExpress: the wait form, shown on a thread of its own so that the work can go on and update it.
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace DevExpress.XtraWaitForm
{
    public class WaitForm : Form
    {
        public virtual void SetCaption(string caption) => Text = caption;
        public virtual void SetDescription(string description) { }
    }
}

namespace DevExpress.XtraSplashScreen
{
    public enum SplashFormStartPosition { Default, CenterScreen, Manual }
    public enum ParentFormState { Unlocked, Locked }
    public class SplashFormProperties { }

    public class SplashScreenManager : IDisposable
    {
        private readonly Type formType;
        private XtraWaitForm.WaitForm form;
        private Thread thread;

        public SplashScreenManager(Type formType, SplashFormStartPosition startPosition, Point location, SplashFormProperties properties, ParentFormState parentState)
        {
            this.formType = formType;
        }

        /// <summary>A form's own manager of its wait form, as the designer creates it.</summary>
        public SplashScreenManager(Form parentForm, Type formType, bool useFadeIn, bool useFadeOut)
        {
            this.formType = formType;
        }

        /// <summary>The manager of the wait form that ShowForm opened.</summary>
        public static SplashScreenManager Default { get; private set; }

        public static void ShowForm(Form parentForm, Type formType, bool useFadeIn, bool useFadeOut, bool throwExceptionIfAlreadyOpened)
        {
            // One wait form at a time: a second call leaves the open one in place.
            if (Default != null && Default.IsSplashFormVisible)
            {
                if (throwExceptionIfAlreadyOpened) throw new InvalidOperationException("The wait form is already open.");
                return;
            }
            Default = new SplashScreenManager(formType, SplashFormStartPosition.CenterScreen, Point.Empty, new SplashFormProperties(), ParentFormState.Unlocked);
            Default.ShowWaitForm();
        }

        /// <summary>
        /// The flag is ignored, and closing when no form is open does nothing. DevExpress throws in
        /// that case when the flag is true.
        /// </summary>
        public static void CloseForm(bool throwExceptionIfAlreadyClosed = true)
        {
            Default?.Dispose();
            Default = null;
        }

        public bool IsSplashFormVisible => form != null && thread != null && thread.IsAlive;

        public void ShowWaitForm()
        {
            var shown = new ManualResetEventSlim();
            thread = new Thread(() =>
            {
                form = (XtraWaitForm.WaitForm)Activator.CreateInstance(formType);
                // The form always opens centered on the screen in this stub. The parent form,
                // start position, location and fade flags given to the constructors have no
                // effect, whereas DevExpress honors them.
                form.StartPosition = FormStartPosition.CenterScreen;
                form.Shown += (s, e) => shown.Set();
                Application.Run(form);
            }) { IsBackground = true };
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            shown.Wait();
        }

        public void SetWaitFormCaption(string caption) => OnForm(() => form.SetCaption(caption));
        public void SetWaitFormDescription(string description) => OnForm(() => form.SetDescription(description));

        public void CloseWaitForm()
        {
            OnForm(() => form.Close());
            thread?.Join();
        }

        private void OnForm(Action action)
        {
            if (IsSplashFormVisible) form.Invoke(action);
        }

        public void Dispose()
        {
            if (IsSplashFormVisible) CloseWaitForm();
        }
    }
}
