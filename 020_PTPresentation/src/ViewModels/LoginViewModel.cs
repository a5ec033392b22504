/*
 * Holds the bindable state of the login screen: label and box texts, button state, progress and
 * the colours the view draws with. Setting picSplash derives a colour scheme from the image's
 * dominant colour. It chooses black or white text by perceived brightness and builds lighter or
 * darker shades for the background, version and error areas. Setting lblError switches the screen
 * between the error display and the version/progress display.
 */
using System;
using System.Drawing;
using System.Windows;
using System.Windows.Media;
using PTPresentation.Util;
using Color = System.Windows.Media.Color;

namespace PTPresentation.ViewModels
{
    public class LoginViewModel : ViewModel
    {
        /// <summary>
        /// The screen starts with the version shown, progress and error hidden, grey backgrounds,
        /// both buttons enabled and an empty error, which leaves ShowError false.
        /// </summary>
        public LoginViewModel()
        {
            ShowProgress = false;
            ShowVersion = true;
            BackgroundColor = Colors.Gray;
            BackgroundColor2 = Colors.Gray;
            GreenColor = new SolidColorBrush(Color.FromRgb(134, 184, 51));
            RedColor = new SolidColorBrush(Color.FromRgb(222, 75, 75));
            YellowColor = new SolidColorBrush(Color.FromRgb(242, 250, 160));
            RememberUserNameChkBox = false;
            lblError = String.Empty;
            ProgressValue1 = 0;
            OKEnabled = true;
            CancelEnabled = true;
        }

        #region Labels
        public string LabelName
        {
            get { return (string)GetValue(nameof(LabelName)); }
            set { SetValue(nameof(LabelName), value); }
        }

        public string LabelPassword
        {
            get { return (string)GetValue(nameof(LabelPassword)); }
            set { SetValue(nameof(LabelPassword), value); }
        }

        public string TextBoxName
        {
            get { return (string)GetValue(nameof(TextBoxName)); }
            set { SetValue(nameof(TextBoxName), value); }
        }
        public string TextBoxPassword
        {
            get { return (string)GetValue(nameof(TextBoxPassword)); }
            set { SetValue(nameof(TextBoxPassword), value); }
        }
        public string LabelProduct
        {
            get { return (string)GetValue(nameof(LabelProduct)); }
            set { SetValue(nameof(LabelProduct), value); }
        }

        #endregion
        #region Elements

        /// <summary>
        /// The image is stored first and then analysed. The value must be a System.Drawing.Bitmap
        /// for the cast in the next step, and the setter rebuilds every derived colour each time it
        /// runs.
        /// </summary>
        public Image picSplash
        {
            get { return (Image)GetValue(nameof(picSplash)); }
            set
            {
                SetValue(nameof(picSplash), value);
                Color c = HSLColor.getDominantColor((System.Drawing.Bitmap)value);
                // c2 and c3 start as two separate HSL copies of the dominant colour, so each can
                // be shifted by its own amount.
                HSLColor c2 = new HSLColor((int)c.R, (int)c.G, (int)c.B);
                HSLColor c3 = new HSLColor((int)c.R, (int)c.G, (int)c.B);
                // A perceived brightness above 130 counts as a light background and gets black
                // text. A value of 130 or below gets white text.
                TextColor = new SolidColorBrush(HSLColor.PerceivedBrightness(c) > 130 ? Colors.Black : Colors.White);
                // On a dark image, with white text, the shades are lightened by 40 and 100. The
                // brighter shade goes to ErrorColor1 and the milder one to ErrorColor2.
                if (TextColor.Color == Colors.White)
                {
                   c2.Luminosity = c2.Luminosity + 40;
                   c3.Luminosity = c3.Luminosity + 100;
                   ErrorColor1 = (Color)c3;
                   ErrorColor2 = (Color)c2;
                }
                else
                {
                    // On a light image, with black text, the shades are darkened by 40 and 100.
                    // ErrorColor1 keeps the dominant colour itself and ErrorColor2 takes the
                    // milder shade.
                    c2.Luminosity = c2.Luminosity - 40;
                    c3.Luminosity = c3.Luminosity - 100;
                    ErrorColor2 = (Color)c2;
                    ErrorColor1 = c;
                }

                // In both branches the shade shifted by 100 is used for the version text and the
                // shade shifted by 40 for the second background, while the first background is the
                // dominant colour unchanged.
                VersionColor = (Color)c3;
                VersionColorBrush = new SolidColorBrush((Color)c3);
                BackgroundColor = c;
                BackgroundColor2 = (Color)c2;
                MessageColor = TextColor;
            }
        }


        public string lblMessage
        {
            get { return (string)GetValue(nameof(lblMessage)); }
            set { SetValue(nameof(lblMessage), value); }
        }
        
        /// <summary>
        /// Any non-empty message shows the error and hides the version and progress. An empty
        /// message only hides the error and leaves ShowVersion and ShowProgress as they were. The
        /// value must not be null, because its Length is read.
        /// </summary>
        public string lblError
        {
            get { return (string)GetValue(nameof(lblError)); }
            set { 
                SetValue(nameof(lblError), value);
                if (value.Length > 0){
                    ShowError=true;
                    ShowVersion=false;
                    ShowProgress=false; 
                }
                else
				    ShowError = false;
            }
        }
        #endregion

        #region Visibility
        public bool ShowProgress
        {
            get { return (bool)GetValue(nameof(ShowProgress)); }
            set { SetValue(nameof(ShowProgress), value); }
        }
        public bool ShowError
        {
            get { return (bool)GetValue(nameof(ShowError)); }
            set { SetValue(nameof(ShowError), value); }
        }
        public bool ShowVersion
        {
            get { return (bool)GetValue(nameof(ShowVersion)); }
            set { SetValue(nameof(ShowVersion), value); }
        }
        #endregion
        #region "Other"
        public bool OKEnabled
        {
            get { return (bool)GetValue(nameof(OKEnabled)); }
            set { SetValue(nameof(OKEnabled), value); }
        }
        public bool CancelEnabled
        {
            get { return (bool)GetValue(nameof(CancelEnabled)); }
            set { SetValue(nameof(CancelEnabled), value); }
        }
        public bool RememberUserNameChkBox
        {
            get { return (bool)GetValue(nameof(RememberUserNameChkBox)); }
            set { SetValue(nameof(RememberUserNameChkBox), value); }
        }
        public string RememberUserNameChkBoxText
        {
            get { return (string) GetValue(nameof(RememberUserNameChkBoxText)); }
            set { SetValue(nameof(RememberUserNameChkBoxText), value); }
        }
        public string splashScreenImageName
        {
            get { return (string)GetValue(nameof(splashScreenImageName)); }
            set { SetValue(nameof(splashScreenImageName), value); }
        }
        #endregion
        
        /// <summary>
        /// Progress amount for the login screen, starting at 0.
        /// </summary>
        public int ProgressValue1
        {
            get { return (int)GetValue(nameof(ProgressValue1)); }
            set { SetValue(nameof(ProgressValue1), value); }
        }

        public string btnOKText
        {
            get { return (string)GetValue(nameof(btnOKText)); }
            set { SetValue(nameof(btnOKText), value); }
        }

        public string btnCancelText
        {
            get { return (string)GetValue(nameof(btnCancelText)); }
            set { SetValue(nameof(btnCancelText), value); }
        }

        public SolidColorBrush GreenColor
        {
            get { return (SolidColorBrush)GetValue(nameof(GreenColor)); }
            set { SetValue(nameof(GreenColor), value); }
        }
        public SolidColorBrush YellowColor
        {
            get { return (SolidColorBrush)GetValue(nameof(YellowColor)); }
            set { SetValue(nameof(YellowColor), value); }
        }
        public SolidColorBrush RedColor
        {
            get { return (SolidColorBrush)GetValue(nameof(RedColor)); }
            set { SetValue(nameof(RedColor), value); }
        }

        public Color BackgroundColor
        {
            get { return (Color)GetValue(nameof(BackgroundColor)); }
            set { SetValue(nameof(BackgroundColor), value); }
        }

        public Color BackgroundColor2
        {
            get { return (Color)GetValue(nameof(BackgroundColor2)); }
            set { SetValue(nameof(BackgroundColor2), value); }
        }

        public Color VersionColor
        {
            get { return (Color)GetValue(nameof(VersionColor)); }
            set { SetValue(nameof(VersionColor), value); }
        }
        public Color ErrorColor1
        {
            get { return (Color)GetValue(nameof(ErrorColor1)); }
            set { SetValue(nameof(ErrorColor1), value); }
        }

        public Color ErrorColor2
        {
            get { return (Color)GetValue(nameof(ErrorColor2)); }
            set { SetValue(nameof(ErrorColor2), value); }
        }

        public SolidColorBrush VersionColorBrush
        {
            get { return (SolidColorBrush)GetValue(nameof(VersionColorBrush)); }
            set { SetValue(nameof(VersionColorBrush), value); }
        }

        public SolidColorBrush TextColor
        {
            get { return (SolidColorBrush)GetValue(nameof(TextColor)); }
            set { SetValue(nameof(TextColor), value); }
        }

        public SolidColorBrush MessageColor
        {
            get { return (SolidColorBrush)GetValue(nameof(MessageColor)); }
            set { SetValue(nameof(MessageColor), value); }
        }
    }
}
