/*
 * A list that creates one T per given file path, using the parameterless constructor, and has each
 * load its file. T must implement IRecoveryItem.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace GarroTix.Utility.Recovery
{
    public class RecoveryList<T> : List<T>
    {
        public RecoveryList()
        {
        }

        public RecoveryList(IEnumerable files)
        {
            foreach (string f in files)
            {
                IRecoveryItem obj = (IRecoveryItem)Activator.CreateInstance<T>();
                obj.Load(f);
                Add((T)obj);
            }
        }
    }
}
