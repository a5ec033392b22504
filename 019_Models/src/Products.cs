/*
 * Holds one shared observable list of product items that views can bind to; UpdateProductsList
 * replaces its contents in place, so the same collection instance is always returned.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using CybeBex.Strings;

namespace Models
{
    public static class Products
    {
        private static readonly ObservableCollection<PTListItem<string>> productList = new ObservableCollection<PTListItem<string>>();

        public static void UpdateProductsList(List<PTListItem<string>> list)
        {
            productList.Clear();
            foreach (var item in list)
            {
                productList.Add(item);
            }
        }

        public static ObservableCollection<PTListItem<string>> ProductList
        {
            get { return productList; }
        }
    }
}
