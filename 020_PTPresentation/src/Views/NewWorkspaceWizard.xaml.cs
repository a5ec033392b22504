/*
 * Holds the workspace templates shown by the wizard in a list, which is set as the control's data
 * context at construction. Each Add call wraps a name, description, image file, font and an opaque
 * template object in a TemplateObject.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using System.Windows.Media.Imaging;
using System.Windows.Media;

namespace PTPresentation.Views
{
    public partial class NewWorkspaceWizard : UserControl
    {
        public NewWorkspaceWizard()
        {
            InitializeComponent();
            // List<T> raises no change notifications, so bindings see items added later only when
            // they read the list again.
            DataContext = m_list;
        }

        List<TemplateObject> m_list = new List<TemplateObject>();

        public void Add(string name, string description, string file, System.Drawing.Font font, Object template)
        {
            m_list.Add(new TemplateObject
                    {
                        Name = name,
                        Description = description,
                        ImageData = new BitmapImage(new Uri(file)),
                        Font = font,
                        template = template
                    });
        }

        public TemplateObject SelectedTemplate { get; set; }
    }

    public class TemplateObject
    {
        public string Name { get; set; }

        public BitmapImage ImageData { get; set; }

        public string Description { get; set; }

        public System.Drawing.Font Font { get; set; }

        public Object template { get; set; }

        /// <summary>
        /// Both derived properties read Font and throw if it is null. FontSize uses the current
        /// culture, so a 10.5 point font can show as "10,5pt".
        /// </summary>
        public string FontFamily {get{return Font.FontFamily.Name;}}

        public string FontSize{ get { return Font.SizeInPoints.ToString() + "pt";} }
    }
}
