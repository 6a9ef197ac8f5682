/*
 * A serializable record holding display text, a link target and a separate code value, all as
 * public fields that stay null until assigned.
 */
using System;
using System.Web;
using System.Web.Hosting;
using System.Web.Configuration;
using System.Web.Security;
using System.Xml.XPath;
using System.Xml.Serialization;

namespace RTE
{
    [Serializable]
    public sealed class RTEDataItem
    {
        public string Text;
        public string Href;
        public string Code;

        public RTEDataItem() { }

        /// <summary>
        /// Code is not set here and stays null until assigned directly.
        /// </summary>
        public RTEDataItem(string text, string href)
        {
            Text = text;
            Href = href;
        }
    }

}
