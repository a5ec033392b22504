/*
 * Shows a small animation by cycling the images of an ImageList as the control's BackgroundImage.
 * StartAnimation makes the control visible and starts a background STA thread that posts each
 * frame to the UI thread with BeginInvoke and sleeps refreshRate milliseconds between frames.
 * StopAnimation clears the flag, aborts the thread, removes the image and hides the control. Both
 * public methods re-post themselves to the UI thread when called from elsewhere, and mRunning is
 * the flag shared by the UI thread and the animation thread.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class WaitingControl : UserControl
    {
        public WaitingControl()
        {
            InitializeComponent();
            OnCreate();
        }

        public ImageList imgList
        {
            get { return mImages; }
            set { mImages = value; }
        }
        public string OwningForm
        {
            get
            {
                // A blank owner name falls back to the parent form's Name; the empty catch covers
                // a missing parent form and leaves the empty string.
                string result = mOwner.Trim();

                if (result.Length == 0)
                {
                    try
                    {
                        result = this.ParentForm.Name;
                    }
                    catch { }
                }

                return result;
            }
            set { mOwner = value; }
        }

        public int refreshRate
        {
            get { return mPeriod; }
            set { mPeriod = value; }
        }

        private void OnCreate()
        {
            mPosition = 0;
            mRunning = false;
            // Frames default to the designer's list of eight icons, shown every 300 ms unless
            // refreshRate is changed.
            mPeriod = 300;
            mImages = imageList;
        }

        public void StartAnimation()
        {
            if (InvokeRequired)
            {
                BeginInvoke(new StartAnimationDelegate(StartAnimation));
                return;
            }

            // Calls made while already running do nothing. Any earlier thread is aborted before a
            // new one starts, so only one animation thread is tracked.
            if (!mRunning)
            {
                mPosition = 0;
                mRunning = true;

                if (!Visible)
                    Visible = true;

                if (mThread != null)
                {
                    try
                    {
                        mThread.Abort();
                    }
                    catch (Exception){ }
                }

                mThread = new Thread(ThreadMethod);
                mThread.SetApartmentState(ApartmentState.STA);
                mThread.Name = "EvtaTro.Tools.Common.WaitingControl_" + OwningForm;
                mThread.Start();
            }
        }

        public void StopAnimation()
        {
            if (this.InvokeRequired)
            {
                this.BeginInvoke(new StopAnimationDelegate(StopAnimation));
                return;
            }

            this.mRunning = false;
            
            try
            {
                if (mThread != null)
                {
                    try
                    {
                        mThread.Abort();
                    }
                    catch { }

                    mThread = null;
                }

                this.BackgroundImage = null;
                this.Visible = false;
            }
            catch (Exception)
            {

            }
        }
        protected override void Dispose(bool disposing)
        {
            // Clearing the flag lets the animation thread leave its loop after its current sleep.
            mRunning = false;
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private delegate void StartAnimationDelegate();
        private delegate void StopAnimationDelegate();

        private void ThreadMethod()
        {
            try
            {
                // A period of zero or less becomes 1000 ms, and the field itself is overwritten.
                if (mPeriod <= 0) mPeriod = 1000;

                while (mRunning)
                {
                    if (mImages.Images.Count > 0)
                    {
                        // The index wraps to 0 once past the last image, so with eight images it
                        // runs 0 to 7 and back to 0. An empty list skips drawing but still sleeps.
                        if (mPosition >= mImages.Images.Count)
                            mPosition = 0;

                        // The frame is copied into a local before posting, so the UI delegate
                        // draws this image even after mPosition moves on. The delegate rechecks
                        // mRunning, so a frame posted just before StopAnimation does not repaint
                        // the cleared control.
                        Image frame = mImages.Images[mPosition];
                        this.BeginInvoke((MethodInvoker)delegate
                        {
                            if (!mRunning) return;
                            this.BackgroundImage = null;
                            this.BackgroundImage = frame;
                        });
                        mPosition++;
                    }

                    Thread.Sleep(mPeriod);
                }
            }
            catch (Exception)
            {
            }
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WaitingControl));
            this.imageList = new System.Windows.Forms.ImageList(this.components);
            this.SuspendLayout();
            // 
            // imageList
            // 
            this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
            this.imageList.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList.Images.SetKeyName(0, "wait1.ico");
            this.imageList.Images.SetKeyName(1, "wait2.ico");
            this.imageList.Images.SetKeyName(2, "wait3.ico");
            this.imageList.Images.SetKeyName(3, "wait4.ico");
            this.imageList.Images.SetKeyName(4, "wait5.ico");
            this.imageList.Images.SetKeyName(5, "wait6.ico");
            this.imageList.Images.SetKeyName(6, "wait7.ico");
            this.imageList.Images.SetKeyName(7, "wait8.ico");
            // 
            // WaitingControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "WaitingControl";
            this.Size = new System.Drawing.Size(16, 16);
            this.ResumeLayout(false);

        }

        #endregion

        private Thread mThread;
        private bool mRunning;
        private int mPosition;
        private int mPeriod;
        private string mOwner = "";
        private ImageList mImages;
        private IContainer components;
        private ImageList imageList;
    }
}
