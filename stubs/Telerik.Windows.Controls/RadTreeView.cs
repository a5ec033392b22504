// Stand-in for Telerik UI for WPF's RadTreeView: a WPF TreeView with the selection, expand and scroll members 020 uses.
using System.Collections;
using System.Linq;
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class RadTreeView : TreeView
    {
        public IList SelectedItems => SelectedItem == null ? new object[0] : new[] { SelectedItem };

        public ScrollViewer ScrollViewer => this.ChildrenOfType<ScrollViewer>().FirstOrDefault();

        public void ExpandAll() => SetExpanded(true);

        public void CollapseAll() => SetExpanded(false);

        void SetExpanded(bool expanded)
        {
            foreach (var item in this.ChildrenOfType<TreeViewItem>().ToList())
                item.IsExpanded = expanded;
        }
    }
}
