using System.Collections.Generic;

namespace WPSMaker.Util
{
    public static class ContainerUtil
    {
        /// <summary>
        /// Appends the element unless the list already holds an equal one, so each entry is kept
        /// once.
        /// </summary>
        public static void InsertElementIfNew<T>(T element, IList<T> list)
        {
            if (!list.Contains(element))
            {
                list.Add(element);
            }
        }
    }
}
