/*
 * Serializable tree node with a text label, an array of items and nested child groups; each
 * constructor sets only the fields it takes, leaving the rest null.
 */
using System;
using System.Drawing.Design;
using System.Web.UI.Design;

namespace RTE
{
    [Serializable]
    public sealed class RTEDataGroup
    {
        public string Text;
        public RTEDataItem[] Items;
        public RTEDataGroup[] Groups;

        public RTEDataGroup() {}
        public RTEDataGroup(string text) { Text = text; }
        public RTEDataGroup(string text, RTEDataItem[] items) { Text = text; Items = items; }
        public RTEDataGroup(string text, RTEDataItem[] items, RTEDataGroup[] groups) { Text = text; Items = items; Groups = groups; }
    }
}
