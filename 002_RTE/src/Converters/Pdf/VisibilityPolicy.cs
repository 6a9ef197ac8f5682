/*
 * Declares four visibility policies: all on, any on, any off and all off.
 */
using System.Drawing.Imaging;
using System.Security.Cryptography;

namespace RTE.Converters.Pdf
{
	public enum VisibilityPolicy
	{
		AllOn,
		AnyOn,
		AnyOff,
		AllOff
	}
}
