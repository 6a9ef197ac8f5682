/*
 * Declares ContentType, the six kinds of PDF content: text, image, line, rect, command and form.
 */
using System.Web;
using System.Web.UI;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Security.Cryptography;
using System.Xml.XPath;

namespace RTE.Convertor.PDF
{
	public enum ContentType
	{
		Text,
		Image,
		Line,
		Rect,
		Command,
		Form
	}
}
