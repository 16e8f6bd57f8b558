using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace OBVEVO.Search
{
    public class WPFParentFinder
    {
        /// <summary>
        /// Walks up the visual tree using 
        ///  <see cref="VisualTreeHelper.GetParent"/> until a parent 
        ///  of the requested type is found.
        /// </summary>
        /// <param name="child">The item to be processed.</param>
        /// <returns>The submitted item's parent, if available. Otherwise null.</returns>
        public static T TryFindParent<T>(DependencyObject child)
          where T : DependencyObject
        {
            //get parent item
            DependencyObject parentObject = VisualTreeHelper.GetParent(child);

            //we've reached the end of the tree
            if (parentObject == null) return null;

            //check if the parent matches the type we're looking for
            T parent = parentObject as T;
            // The first match walking upward is returned, so the nearest ancestor of type T wins.
            if (parent != null)
            {
                return parent;
            }
            else
            {
                //use recursion to proceed with next level
                return TryFindParent<T>(parentObject);
            }
        }

        
        /// <summary>
        /// Поиск первого дочернего элемента указанного типа.
        /// </summary>
        /// <typeparam name="T">Тип который нужно найти.</typeparam>
        /// <param name="parent">Начальный объект.</param>
        /// <returns>Первый указанный элемент, если найден, иначе - пусто.</returns>
        public static T TryFindFirstChild<T>(DependencyObject parent) where T : DependencyObject
        {
            // Breadth first on each level: all direct children are checked before any is descended
            // into, so a shallower match beats a deeper one earlier in order.
            ArrayList childs = new ArrayList();

            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(parent, i);
                childs.Add(child);

                if (child is T) return child as T;
            }
            // Recursion descends one level per call; very deep trees add stack depth.
            foreach (DependencyObject child in childs)
            {
                var found = TryFindFirstChild<T>(child);
                if (found != null)
                    return found;
            }

            return null;
        }

        /// <summary>
        /// Collects every T in the subtree, including T elements nested inside other T elements;
        /// parent itself is not included.
        /// </summary>
        public static List<T> TryFindChildren<T>(DependencyObject parent) where T : DependencyObject
        {
            List<T> list = new List<T>();

            ArrayList childs = new ArrayList();
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(parent, i);
                childs.Add(child);

                if (child is T)
                    list.Add(child as T);
            }

            // Each child's descendants are appended after all direct children, so the order is not
            // strict document order.
            foreach (DependencyObject child in childs)
            {
                var found = TryFindChildren<T>(child);
                list.AddRange(found);
            }

            return list;
        }

    }

}
