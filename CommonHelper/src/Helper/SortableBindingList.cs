/*
 * Lets a bound grid sort the list by any property: ApplySortCore sorts the wrapped List<T> in
 * place and records the property and direction that the IsSortedCore, SortPropertyCore and
 * SortDirectionCore overrides report back.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;

namespace CommonHelper.Helper
{
    /// <summary>A binding list that a grid can sort by clicking a column header.</summary>
    public class SortableBindingList<T> : BindingList<T>
    {
        private bool m_IsSorted;
        private PropertyDescriptor m_SortProperty;
        private ListSortDirection m_SortDirection;

        public SortableBindingList(List<T> list) : base(list)
        {
        }

        protected override bool SupportsSortingCore { get { return true; } }
        protected override bool IsSortedCore { get { return m_IsSorted; } }
        protected override PropertyDescriptor SortPropertyCore { get { return m_SortProperty; } }
        protected override ListSortDirection SortDirectionCore { get { return m_SortDirection; } }

        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            // The cast holds because the constructor hands its List<T> to BindingList, which keeps
            // it as Items, so sorting here reorders that same list.
            List<T> items = (List<T>)Items;
            items.Sort((a, b) =>
            {
                // Nulls sort before other values, and values that are not IComparable compare by
                // their ToString text.
                int result = Comparer.Default.Compare(ComparableValue(prop.GetValue(a)), ComparableValue(prop.GetValue(b)));
                return direction == ListSortDirection.Ascending ? result : -result;
            });
            m_SortProperty = prop;
            m_SortDirection = direction;
            m_IsSorted = true;
            // A Reset notice makes bound controls reread every row.
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        protected override void RemoveSortCore()
        {
            // Only the sort state is cleared; the items keep their sorted order.
            m_IsSorted = false;
            m_SortProperty = null;
        }

        private static object ComparableValue(object value)
        {
            return value == null || value is IComparable ? value : value.ToString();
        }
    }
}
