/*
 * Parses one tag's source, from '<' to '>', into its name, end-tag and self-closing flags and a
 * linked list of attributes, and writes it back as HTML. IsValid becomes true only when the scan
 * reaches '>', a final self-closing '/', or the end of the text without meeting a malformed part.
 * Attribute edits set IsModified, and WriteHtmlCode then rebuilds the tag from Name and the
 * attributes instead of copying RawCode.
 */
using System;
using System.Web;
using System.Text;

namespace RTE
{
	internal class FilterElement : FilterNode
	{
		public string Name;	// ElementTag Name
		public string NameLower; // Name.ToLower()
		public FilterElement EndTag;	// endtag
		public FilterAttribute HeadAttribute, LastAttribute;	// attributes
		public string BBCodeEndTagCode;
		public bool IsValid = false;	// 是否合法
		public bool IsEndTag = false;	// 是否结束标签
		public bool IsClosed = false;	// 如果是起始标签，是否闭合，如果是结束标签本属性无实际意义

		/// <summary>
		/// Expects code to start with '&lt;'; code[1] being '/' marks an end tag. For &lt;a href=x
		/// title="y"&gt; the scan yields href with value x and title with value y and quote '"'.
		/// </summary>
		public FilterElement(string code)
		{
			int len = code.Length;
			char ch = code[1];
			string tempstr;

			RawCode = code;

			if (ch == '/')
				IsEndTag = true;

			Name = ParseNodeName(code, IsEndTag ? 2 : 1);
			if (Name == null)
				return;
			NameLower = Name.ToLower();
			int attrpos = Name.Length + (IsEndTag ? 2 : 1);
			int i = attrpos;
			while (i < len)
			{
				ch = code[i];

				if (char.IsWhiteSpace(ch))
				{
					// 空白字符，跳过
					i++;
					continue;
				}

				if (ch == '>')
				{
					// 结尾了
					IsValid = true;
					return;
				}

				// A start tag whose '/' is not second to last, or any end tag containing '/',
				// stops here with IsValid still false.
				if (ch == '/')
				{
					// 这可能是自闭合标签的结尾，但即使它是自闭合标签也必须位于最后
					if ((i == len - 2) && !IsEndTag)
					{
						// 自闭合标签
						IsClosed = true;
						IsValid = true;
					}
					return;
				}

				// A name followed straight by anything other than whitespace, '>' or '/' leaves
				// the tag invalid.
				if (i == attrpos)
				{
					//* 如果名称之后不接空白字符或关闭字符则是不合法的
					return;
				}

				tempstr = ParseNodeName(code, i);
				if (tempstr == null)
					return;
				int attrstart = i;
				i += tempstr.Length;
				SkipWhiteSpace(code, ref i);
				ch = code[i];
				if (ch != '=')
				{
					// 只有属性，没有值
					AddAttribute(new FilterAttribute(code.Substring(attrstart, i - attrstart), tempstr));
					continue;
				}

				// 跳过 '='
				i++;
				SkipWhiteSpace(code, ref i);
				ch = code[i];

				if (ch == '>')
				{
					AddAttribute(new FilterAttribute(code.Substring(attrstart, i - attrstart), tempstr));
					break;
				}


				int valendpos;
				FilterAttribute fattr;

				// A quoted value runs to the next matching quote, so title="a>b" keeps its '>'. A
				// missing closing quote leaves the tag invalid. The attribute's RawCode includes
				// both quotes.
				if (ch == '"' || ch == '\'')
				{
					// "" & ''

					// 跳过开始的引号
					i++;
					valendpos = code.IndexOf(ch, i);
					if (valendpos == -1)
						return;

					fattr = new FilterAttribute(code.Substring(attrstart, valendpos + 1 - attrstart), tempstr);
					fattr.Quote = ch.ToString();
					fattr.SetValueCode(code.Substring(i, valendpos - i));
					AddAttribute(fattr);

					i = valendpos + 1;
				}
				else
				{
					// 无引号
					// 查找值的结尾
					valendpos = i + 1;
					while (valendpos < len)
					{
						ch = code[valendpos];
						if (ch == '>')
							break;
						if (ch == '/' && valendpos == len - 2)
							break;
						if (char.IsWhiteSpace(ch))
							break;
						valendpos++;
					}

					fattr = new FilterAttribute(code.Substring(attrstart, valendpos - attrstart), tempstr);
					fattr.SetValueCode(code.Substring(i, valendpos - i));
					AddAttribute(fattr);

					i = valendpos;
				}
			}// end while

			IsValid = true;
		}

		/// <summary>
		/// Unlinks this node from the main chain. With all set, everything through EndTag goes too;
		/// otherwise EndTag is unlinked alone and the content between stays. NextNode is read again
		/// because, when the end tag directly follows, removing it relinks this node's NextNode
		/// past the end tag.
		/// </summary>
		public void Remove(bool all)
		{
			FilterNode prevnode = PrevNode;
			FilterNode nextnode = NextNode;
			
			if (EndTag != null)
			{
				if (all)
					nextnode = EndTag.NextNode;
				else
				{
					EndTag.Remove(false);
					nextnode = NextNode;
				}
			}

			if (prevnode != null)
				prevnode.NextNode = nextnode;
			if (nextnode != null)
				nextnode.PrevNode = prevnode;
		}

		/// <summary>
		/// Expects a lower-case name; returns the decoded value of the first match, or null when
		/// the attribute is absent or has no value.
		/// </summary>
		public string GetAttribute(string namelower)
		{
			for (FilterAttribute attr = HeadAttribute; attr != null; attr = (FilterAttribute)attr.NextNode)
			{
				if (attr.NameLower == namelower)
					return attr.Value;
			}

			return null;
		}

		public void RemoveAttribute(FilterAttribute attr)
		{
			// Moves HeadAttribute or LastAttribute when the removed attribute sat at either end.
			FilterNode prev = attr.PrevNode;
			FilterNode next = attr.NextNode;

			if (prev != null)
				prev.NextNode = next;
			else
				HeadAttribute = (FilterAttribute)next;
			if (next != null)
				next.PrevNode = prev;
			else
				LastAttribute = (FilterAttribute)prev;

			IsModified = true;
		}

		public override void EncodeToEntity()
		{
			for (FilterAttribute attr = HeadAttribute; attr != null; attr = (FilterAttribute)attr.NextNode)
			{
				attr.EncodeToEntity();
			}
		}

		private void AddAttribute(FilterAttribute attr)
		{
			// Setting Parent lets a later Value change mark this element modified.
			attr.Parent = this;
			if (HeadAttribute == null)
			{
				HeadAttribute = attr;
				LastAttribute = attr;
			}
			else
			{
				attr.PrevNode = LastAttribute;
				LastAttribute.NextNode = attr;
				LastAttribute = attr;
			}
		}

		public override void WriteHtmlCode(StringBuilder builder)
		{
			// End tags are rebuilt as </Name> without attributes; start tags get a space before
			// each attribute, and a '/' before '>' when self-closed.
			if (!IsModified)
			{
				builder.Append(RawCode);
			}
			else if (IsEndTag)
			{
				builder.Append("</");
				builder.Append(Name);
				builder.Append(">");
			}
			else
			{
				builder.Append("<");
				builder.Append(Name);

				// Render attribute
				for (FilterAttribute attr = HeadAttribute; attr != null; attr = (FilterAttribute)attr.NextNode)
				{
					builder.Append(" ");
					attr.WriteHtmlCode(builder);
				}

				if (IsClosed)
					builder.Append("/");
				builder.Append(">");
			}
		}

		public bool IsTSS()
		{
			switch (NameLower)
			{
				case "script":
				case "style":
				case "textarea":
					return true;
			}

			return false;
		}
	}
}
