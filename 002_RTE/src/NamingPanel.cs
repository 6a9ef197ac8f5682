/*
 * A Panel that acts as an ASP.NET naming container, so IDs of controls placed inside it are scoped
 * to it.
 */
#region Using directives


using System.Security.Permissions;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

#endregion

namespace RTE
{
	public class NamingPanel : Panel, INamingContainer
	{
		// Methods
		public NamingPanel()
		{
		}
	}
}
