using System;
using System.Collections.Generic;
using System.Collections;

namespace DrameTec.Show
{
    /// <summary>
    /// Collection of panels.
    /// </summary>
    [Serializable]
    public class PanelBaseCollection : CollectionBase
    {
        /// <summary>
        /// Adds a panel to the collection.
        /// </summary>
        /// <param name="panel">Panel to add.</param>
        /// <returns>Int.</returns>
        public int Add(Panel panel)
        {
            // Returns the zero-based index the panel was stored at.
            return List.Add(panel);
        }

        /// <summary>
        /// Inserts a panel before a specific item.
        /// </summary>
        /// <param name="index">Index.</param>
        /// <param name="panel">Panel.</param>
        public void Insert(int index, Panel panel)
        {
            List.Insert(index, panel);
        }

        /// <summary>
        /// Removes a panel from the collection.
        /// </summary>
        /// <param name="panel">Panel to remove.</param>
        public void Remove(Panel panel)
        {
            List.Remove(panel);
        }

        /// <summary>
        /// Checks if the panel is in collection.
        /// </summary>
        /// <param name="panel">Panel to check.</param>
        /// <returns>Bool.</returns>
        public bool Contains(Panel panel)
        {
            return (List.Contains(panel));
        }

        /// <summary>
        /// Returns the index where the panel is inserted in the collection.
        /// </summary>
        /// <param name="panel">Panel to search for.</param>
        /// <returns>Int.</returns>
        public int IndexOf(Panel panel)
        {
            // Returns -1 when the panel is not in the collection; matching goes through Equals,
            // which Panel does not override, so this compares references.
            return List.IndexOf(panel);
        }

        /// <summary>
        /// Copy To.
        /// </summary>
        /// <param name="array">Array passed.</param>
        /// <param name="index">Index.</param>
        public void CopyTo(Panel[] array, int index)
        {
            List.CopyTo(array, index);
        }

        /// <summary>
        /// Indexer.
        /// </summary>
        public Panel this[int index]
        {
            get
            {
                // Throws ArgumentOutOfRangeException for an index outside 0 to Count - 1.
                return (Panel)List[index];
            }

            set
            {
                List[index] = value;
            }
        }
    }
}
