/*
 * Identifies a grid cell by row number and column name. Equality compares both parts, and the hash
 * comes from the "row;colName" text, such as "3;Sales", so equal cells hash alike and work as
 * dictionary keys and with List.Contains. Changing Row or ColName on an instance already used as a
 * key stops it from being found.
 */
using System;

namespace GarroTix.MiniGraph
{
    [Serializable]
    public class RowCol
    {
        internal int row;
        internal string colName;

        public RowCol()
        {
        }

        public RowCol(int row, string colName)
        {
            this.row = row;
            this.colName = colName;
        }

        public int Row
        {
            get { return row; }
            set { row = value; }
        }

        public string ColName
        {
            get { return colName; }
            set { colName = value; }
        }

        public override string ToString()
        {
            return string.Format("{0};{1}", row, colName);
        }

        public override bool Equals(object obj)
        {
            if (obj is RowCol)
            {
                RowCol p = (RowCol)obj;
                return this.Row == p.row && this.colName == p.colName;
            }
            return false;
        }

        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }
    }
}
