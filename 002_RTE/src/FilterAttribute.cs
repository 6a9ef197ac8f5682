/*
 * Holds one attribute as raw source plus a lazily decoded value. The parser stores the raw value
 * text with SetValueCode, which marks nothing modified. Value decodes it once and caches it, and
 * ValueLower caches a lower-case copy. Assigning Value marks both the attribute and its parent
 * element modified; WriteHtmlCode then rebuilds the attribute instead of echoing RawCode.
 */
using System;
using System.Text;

namespace RTE
{
	internal class FilterAttribute : FilterNode
	{
		public string Name;	// Attribute Name
		public string NameLower;	// Name.ToLower()
		public string Quote;	// value quote: null, ', or "
		private string _valcode;
		private string _value;
		private string _valuelower;

		public FilterAttribute(string code, string attrname)
		{
			RawCode = code;
			Name = attrname;
			NameLower = Name.ToLower();
		}

		public override void WriteHtmlCode(StringBuilder builder)
		{
			if (!IsModified)
			{
				builder.Append(RawCode);
			}
			else
			{
				builder.Append(Name);
				if (_value == null && _valcode == null)
					return;

				builder.Append("=");
				if (Quote != null)
					builder.Append(Quote);
				if (_valcode != null)
					builder.Append(_valcode);
				else
					builder.Append(HtmlEncode(_value));
				if (Quote != null)
					builder.Append(Quote);
			}
		}

		public override void EncodeToEntity()
		{
			// Decodes and re-encodes the value code; only when the result differs from the stored
			// code is that code dropped, so WriteHtmlCode writes the encoded _value and the parent
			// is marked modified.
			if (_valcode == null)
				return;
			_valuelower = null;
			_value = HtmlDecode(_valcode);
			string ec = HtmlEncode(_value);
			if (ec == _valcode)
				return;
			_valcode = null;
			IsModified = true;
			if (Parent != null)
				Parent.IsModified = true;
		}

		public string ValueLower
		{
			get
			{
				if (_valuelower != null)
					return _valuelower;
				else if (Value == null)
					return null;
				else
				{
					_valuelower = _value.ToLower();
					return _valuelower;
				}
			}
		}

		public string Value
		{
			get
			{
				if (_value != null)
					return _value;
				else if (_valcode == null)
					return null;
				else
				{
					_value = HtmlDecode(_valcode);
					return _value;
				}
			}
			set
			{
				_value = value;
				_valcode = null;
				_valuelower = null;
				IsModified = true;

				if (Parent != null)
					Parent.IsModified = true;
			}
		}

		public void SetValueCode(string valcode)
		{
			_value = null;
			_valcode = valcode;
			_valuelower = null;
		}
	}
}
