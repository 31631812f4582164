/*
 * Holds one selected string value, compared by that value, plus a static Items list shared by
 * every instance. Items returns the same underlying list object each time, so changes made through
 * it are seen everywhere. Two selections whose Value is null count as equal.
 */
using System;
using System.Collections.Generic;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.Import.Configuration.Configurations
{
    [Serializable]
    public  class Selection
    {

        public static List<string> Items
        {
            get { return LocalItems; }
        }

        private string SelectedValue;
      
        public string Value
        {
            get { return SelectedValue; }
            set { SelectedValue = value; }
        }


        public override bool Equals(object obj)
        {
            if (obj as Selection == null)
                return false;
            else
                return (obj as Selection).Value == Value;
        }

        public override int GetHashCode()
        {
            return Value.GetHashCode();
        }

        public Selection()
        {
        }

        private static List<string> LocalItems = new List<string> { };
    }


}
