/*
 * Combo box editor whose static constructor registers its repository item type before first use.
 * EditorTypeName must match the registered name so DevExpress pairs it with
 * PTDevxRepositoryItemComboBox.
 */
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using System.ComponentModel;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTDevxComboBoxEdit : ComboBoxEdit
    {
        static PTDevxComboBoxEdit() => PTDevxRepositoryItemComboBox.RegisterEditor();

        public PTDevxComboBoxEdit()
        {
        }

        public override string EditorTypeName => "PTDevxComboBoxEdit";

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public PTDevxRepositoryItemComboBox Properties => base.Properties as PTDevxRepositoryItemComboBox;
    }
}
