/*
 * Brackets a batch of GridView data changes in a using block. The constructor records whether an
 * editor is open and which cell is focused, then calls BeginDataUpdate. Dispose calls
 * EndDataUpdate and, if an editor was open, refocuses the same column and row handle and reopens
 * the editor.
 */
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Grid;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    public class EditableGridUpdateHelper : System.IDisposable
    {
        private readonly GridView m_GridView;
        private readonly bool m_IsEditorShown;
        private readonly GridColumn m_FocusedColumn;
        private readonly int m_FocusedRow;

        public EditableGridUpdateHelper(GridView gridView)
        {
            m_GridView = gridView;
            m_IsEditorShown = gridView.IsEditing;
            m_FocusedColumn = gridView.FocusedColumn;
            m_FocusedRow = gridView.FocusedRowHandle;
            m_GridView.BeginDataUpdate();
        }

        public void Dispose()
        {
            m_GridView.EndDataUpdate();
            if (m_IsEditorShown)
            {
                m_GridView.FocusedColumn = m_FocusedColumn;
                m_GridView.FocusedRowHandle = m_FocusedRow;
                m_GridView.ShowEditor();
            }
        }
    }
}
