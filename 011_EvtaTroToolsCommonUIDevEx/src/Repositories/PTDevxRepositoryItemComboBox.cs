/*
 * Repository item for the custom combo box that registers it with DevExpress under the name
 * PTDevxComboBoxEdit. The registration pairs the editor, this item, ComboBoxViewInfo and a
 * ButtonEditPainter. It stores EditValueChangedFiringMode in its own field and copies that field
 * in Assign when the source is the same type.
 */
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using System.Drawing;
using EditorsControls = EvtaTro.Tools.Common.UI.DevEx.Controls;

namespace EvtaTro.Tools.Common.UI.DevEx.Repositories
{
    public class PTDevxRepositoryItemComboBox : RepositoryItemComboBox
    {
        private DevExpress.XtraEditors.Controls.EditValueChangedFiringMode m_editMode;
        internal const string EditorName = "PTDevxComboBoxEdit";

        static PTDevxRepositoryItemComboBox() => RegisterEditor();

        public PTDevxRepositoryItemComboBox()
        {
        }

        /// <summary>
        /// The literal must stay equal to EditorName and to the editor's EditorTypeName.
        /// </summary>
        public static void RegisterEditor() => EditorRegistrationInfo.Default.Editors.Add(new EditorClassInfo("PTDevxComboBoxEdit", typeof(EditorsControls.PTDevxComboBoxEdit), typeof(PTDevxRepositoryItemComboBox), typeof(ComboBoxViewInfo), (BaseEditPainter)new ButtonEditPainter(), true, (Image)null));

        public override DevExpress.XtraEditors.Controls.EditValueChangedFiringMode EditValueChangedFiringMode
        {
            get => m_editMode;
            set => m_editMode = value;
        }

        public override void Assign(RepositoryItem item)
        {
            // BeginUpdate, with EndUpdate in the finally block, batches the base copy and the
            // field update into one change, even if the copy throws.
            BeginUpdate();
            try
            {
                base.Assign(item);
                if (item is PTDevxRepositoryItemComboBox comboBox)
                    m_editMode = comboBox.EditValueChangedFiringMode;
            }
            finally
            {
                EndUpdate();
            }
        }
    }
}
