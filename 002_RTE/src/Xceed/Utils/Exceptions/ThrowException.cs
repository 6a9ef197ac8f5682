/*
 * Static helpers that each throw ArgumentException, ArgumentOutOfRangeException or
 * LicenseException built from their arguments, so none of them returns normally.
 */
using System;
namespace Xceed.Utils.Exceptions
{
    internal class ThrowException
	{
		/// <summary>
		/// The private constructor keeps this helper class from being instantiated.
		/// </summary>
		private ThrowException()
		{}

		public static void ThrowArgumentException( string message, string paramName, Exception innerExcept )
		{

            throw new ArgumentException(message, paramName, innerExcept);
		}

		public static void ThrowArgumentOutOfRangeException( string paramName, object value, string message )
		{
            throw new ArgumentOutOfRangeException(paramName, value, message);
		}

		public static void ThrowLicenseException( Type type, object instance, string message )
		{

            throw new System.ComponentModel.LicenseException(type, instance, message);
		}
	}
}
