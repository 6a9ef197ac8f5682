/*
 * Converts between the editor's parsed HTML node chain and BBCode in both directions. HTML2BBCode
 * walks a FilterNode chain once. For each start element it writes the opening bracket tags at once
 * and prepends the matching closers onto that element's end tag, so they come out when the end tag
 * is reached. BBCode2HTML first tokenizes the text with ParseHtmlCode into a doubly linked
 * BBCodeNode list bounded by empty head and tail nodes. BuildRelation then pairs start and end
 * tags, and a final pass maps each node to HTML, HTML-encoding text and values. BuildRelation must
 * run before that pass because the h and img cases read EndTag.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Web;

namespace RTE
{
	internal class BBCodeConverter
	{
		/// <summary>
		/// Returns BBCode for the chain starting at headnode; a null headnode gives an empty
		/// string. Closers are prepended to the end tag's BBCodeEndTagCode, so tags close in
		/// reverse order of opening: &lt;b style='color:red'&gt; writes [b][color=red] and leaves
		/// "[/color][/b]" on its end tag. Because the closers are stored on the end-tag nodes,
		/// running this twice on the same chain repeats each closer.
		/// </summary>
		public static string HTML2BBCode(FilterNode headnode)
		{
			StringBuilder builder = new StringBuilder();
			StringWriter writer = new StringWriter(builder);
			string tempstr;

			for (FilterNode pnode = headnode; pnode != null; pnode = pnode.NextNode)
			{
				if (pnode is FilterText)
				{
					FilterText ftext = (FilterText)pnode;
					// Entities are decoded straight into the writer; NewCode is used instead of
					// RawCode when the node is marked modified.
					HttpUtility.HtmlDecode(ftext.IsModified ? ftext.NewCode : ftext.RawCode, writer);
				}
				else if (pnode is FilterElement)
				{
					FilterElement felement = (FilterElement)pnode;
					if (felement.IsEndTag)
					{
						// Writes whatever closers the matching start tag prepended; an end tag
						// that no start tag claimed has a null code, which writes nothing.
						writer.Write(felement.BBCodeEndTagCode);
					}
					else if (felement.IsClosed)
					{
						// Self-closed elements: br and hr become a line break, img becomes
						// [img]src[/img] only when src is non-empty, and any other self-closed
						// element is dropped.
						switch (felement.NameLower)
						{
							case "br":
							case "hr":
								writer.WriteLine();
								break;
							case "img":
								tempstr = felement.GetAttribute("src");
								if (Util.IsNullOrEmpty(tempstr))
									break;
								writer.Write("[img]");
								writer.Write(tempstr);
								writer.Write("[/img]");
								break;
						}
					}
					else
					{
						// A start tag with no paired end tag is skipped entirely, style included,
						// because there is no node to carry its closers.
						if (felement.EndTag == null)
							continue;

						string align, face, size, clsname;

						switch (felement.NameLower)
						{
							case "font":
								// The font name attribute maps to [face=...] and size to
								// [size=...]; for <font name=A size=2> the output is
								// [face=A][size=2] and the end tag gets "[/size][/face]".
								face = felement.GetAttribute("name");
								if (!Util.IsNullOrEmpty(face))
								{
									writer.Write("[face=" + face + "]");
									felement.EndTag.BBCodeEndTagCode = "[/face]" + felement.EndTag.BBCodeEndTagCode;
								}
								
								size = felement.GetAttribute("size");
								if (!Util.IsNullOrEmpty(size))
								{
									writer.Write("[size=" + size + "]");
									felement.EndTag.BBCodeEndTagCode = "[/size]" + felement.EndTag.BBCodeEndTagCode;
								}
								break;

							case "strike":
							case "s":
								writer.Write("[s]");
								felement.EndTag.BBCodeEndTagCode = "[/s]" + felement.EndTag.BBCodeEndTagCode;
								break;
							case "u":
								writer.Write("[u]");
								felement.EndTag.BBCodeEndTagCode = "[/u]" + felement.EndTag.BBCodeEndTagCode;
								break;
							case "em":
							case "i":
								writer.Write("[i]");
								felement.EndTag.BBCodeEndTagCode = "[/i]" + felement.EndTag.BBCodeEndTagCode;
								break;
							case "strong":
							case "b":
								writer.Write("[b]");
								felement.EndTag.BBCodeEndTagCode = "[/b]" + felement.EndTag.BBCodeEndTagCode;
								break;
							case "sup":
								writer.Write("[sup]");
								felement.EndTag.BBCodeEndTagCode = "[/sup]" + felement.EndTag.BBCodeEndTagCode;
								break;
							case "sub":
								writer.Write("[sub]");
								felement.EndTag.BBCodeEndTagCode = "[/sub]" + felement.EndTag.BBCodeEndTagCode;
								break;

							case "h1":
							case "h2":
							case "h3":
							case "h4":
							case "h5":
							case "h6":
								// The level is the digit after 'h': "h3".Substring(1) is "3",
								// giving [h=3], which BBCode2HTML turns back into <h3>.
								writer.Write("[h=" + felement.NameLower.Substring(1) + "]");
								felement.EndTag.BBCodeEndTagCode = "[/h]" + felement.EndTag.BBCodeEndTagCode;
								break;

							case "pre":
								writer.Write("[pre]");
								felement.EndTag.BBCodeEndTagCode = "[/pre]" + felement.EndTag.BBCodeEndTagCode;
								break;

							// Block containers all collapse to [p]; legend writes no opener and
							// only puts a line break in front of its end tag's closers.
							case "p":
							case "div":
							case "fieldset":
								writer.Write("[p]");
								felement.EndTag.BBCodeEndTagCode = "[/p]" + felement.EndTag.BBCodeEndTagCode;
								break;
							case "legend":
								felement.EndTag.BBCodeEndTagCode = "\r\n" + felement.EndTag.BBCodeEndTagCode;
								break;

							case "blockquote":
								writer.Write("[quote]");
								felement.EndTag.BBCodeEndTagCode = "[/quote]" + felement.EndTag.BBCodeEndTagCode;
								break;

							case "table":
							case "tr":
							case "td":
								// table, tr and td keep their own names as BBCode tags; th is
								// written as td.
								writer.Write("[" + felement.NameLower + "]");
								felement.EndTag.BBCodeEndTagCode = "[/" + felement.NameLower + "]" + felement.EndTag.BBCodeEndTagCode;
								break;
							case "th":
								writer.Write("[td]");
								felement.EndTag.BBCodeEndTagCode = "[/td]" + felement.EndTag.BBCodeEndTagCode;
								break;

							case "a":
								// A link without a non-empty href adds no tag, so only its content
								// is written.
								tempstr = felement.GetAttribute("href");
								if (Util.IsNullOrEmpty(tempstr))
									break;

								writer.Write("[url=" + tempstr + "]");
								felement.EndTag.BBCodeEndTagCode = "[/url]" + felement.EndTag.BBCodeEndTagCode;
								break;

							case "textarea":
								writer.Write("[code]");
								felement.EndTag.BBCodeEndTagCode = "[/code]" + felement.EndTag.BBCodeEndTagCode;
								break;

							case "ul":
								writer.Write("[list]");
								felement.EndTag.BBCodeEndTagCode = "[/list]" + felement.EndTag.BBCodeEndTagCode;
								break;
							case "ol":
								writer.Write("[list=1]");
								felement.EndTag.BBCodeEndTagCode = "[/list]" + felement.EndTag.BBCodeEndTagCode;
								break;
							// li writes [*] and adds no closer, since a list item has no BBCode
							// end tag.
							case "li":
								writer.Write("[*]");
								break;

							case "center":
								writer.Write("[align=center]");
								felement.EndTag.BBCodeEndTagCode = "[/align]" + felement.EndTag.BBCodeEndTagCode;
								break;
						}

						// 下面开始样式转换
						tempstr = felement.GetAttribute("style");
						// Style declarations add tags after those from the element name. Because
						// each closer is prepended, a style tag closes before the element's own
						// tag.
						if (Util.IsNullOrEmpty(tempstr))
							continue;

						// 模式: Property: Value
						string[] strs = tempstr.Split(';');
						for (int i = 0; i < strs.Length; i++)
						{
							string styleitem = strs[i];

							int pos = styleitem.IndexOf(':');
							if (pos == -1)
								continue;
							// The value is everything after the first colon, trimmed, so "color:
							// #f00" gives "#f00". Values holding '[' or ']' are dropped, so a
							// value cannot open or close a bracket tag in the output.
							string val = styleitem.Substring(pos + 1).Trim();
							if (val.Length == 0 || val.IndexOf('[') != -1 || val.IndexOf(']') != -1)
								continue;
							// Property names are compared lower-case; unlisted properties write
							// nothing.
							string prop = styleitem.Substring(0, pos).Trim().ToLower();

							switch (prop)
							{
								case "text-align":
									writer.Write("[align=" + val + "]");
									felement.EndTag.BBCodeEndTagCode = "[/align]" + felement.EndTag.BBCodeEndTagCode;
									break;
								case "font-weight":
									if (val.ToLower() == "bold")
									{
										writer.Write("[b]");
										felement.EndTag.BBCodeEndTagCode = "[/b]" + felement.EndTag.BBCodeEndTagCode;
									}
									break;
								case "font-style":
									if (val.ToLower() == "italic")
									{
										writer.Write("[i]");
										felement.EndTag.BBCodeEndTagCode = "[/i]" + felement.EndTag.BBCodeEndTagCode;
									}
									break;
								case "text-decoration":
									// Both keywords may appear together: "underline line-through"
									// writes [u][s] and leaves "[/s][/u]" in front of the end
									// tag's closers.
									if (val.ToLower().IndexOf("underline") != -1)
									{
										writer.Write("[u]");
										felement.EndTag.BBCodeEndTagCode = "[/u]" + felement.EndTag.BBCodeEndTagCode;
									}
									if (val.ToLower().IndexOf("line-through") != -1)
									{
										writer.Write("[s]");
										felement.EndTag.BBCodeEndTagCode = "[/s]" + felement.EndTag.BBCodeEndTagCode;
									}
									break;
								case "vertical-align":
									// Only the exact values sub and super are recognised; other
									// vertical-align values are ignored.
									if (val.ToLower() == "sub")
									{
										writer.Write("[sub]");
										felement.EndTag.BBCodeEndTagCode = "[/sub]" + felement.EndTag.BBCodeEndTagCode;
									}
									if (val.ToLower() == "super")
									{
										writer.Write("[sup]");
										felement.EndTag.BBCodeEndTagCode = "[/sup]" + felement.EndTag.BBCodeEndTagCode;
									}
									break;
								case "font-family":
									// font-family, font-size and color values are copied into the
									// tag value as they are.
									writer.Write("[face=" + val + "]");
									felement.EndTag.BBCodeEndTagCode = "[/face]" + felement.EndTag.BBCodeEndTagCode;
									break;
								case "font-size":
									writer.Write("[size=" + val + "]");
									felement.EndTag.BBCodeEndTagCode = "[/size]" + felement.EndTag.BBCodeEndTagCode;
									break;
								case "color":
									writer.Write("[color=" + val + "]");
									felement.EndTag.BBCodeEndTagCode = "[/color]" + felement.EndTag.BBCodeEndTagCode;
									break;
							}
						}
					}
				}
			}

			return builder.ToString();
		}

		/// <summary>
		/// Returns "" for null input. Tags are emitted in the order found without checking balance,
		/// so a lone [b] still writes &lt;b&gt;. Only h and img depend on the pairing made by
		/// BuildRelation.
		/// </summary>
		public static string BBCode2HTML(string code)
		{
			if (code == null)
				return "";

			StringWriter writer = new StringWriter();
			BBCodeNode headnode = ParseHtmlCode(code);
			BuildRelation(headnode);
			// True between [code] and [/code], so newlines there stay newlines inside the textarea
			// instead of becoming <br/>.
			bool incode = false;

			for (BBCodeNode pnode = headnode; pnode != null; pnode = pnode.NextNode)
			{
				// Text nodes and the empty head and tail nodes have a null Name; the latter also
				// have a null Value and write nothing.
				if (pnode.Name == null)
				{
					// 文本节点
					if (pnode.Value != null)
					{
						// Carriage returns are removed before newlines are replaced, so "a\r\nb"
						// outside code becomes "a<br/>b".
						writer.Write(HttpUtility.HtmlEncode(pnode.Value).Replace("\r", "").Replace("\n", incode ? "\n" : "<br/>"));
					}
					continue;
				}

				// 标签节点
				switch (pnode.Name.ToLower())
				{
					case "*":
						writer.Write("<li>");
						continue;
					
					case "h":
						// [h=N] is written only when it has a paired [/h] and its value passes
						// OnlyNumber. The level is copied to the end tag so [/h] can write the
						// matching close: [h=2]x[/h] gives <h2>x</h2>. An [/h] whose start was
						// rejected keeps a null value and writes nothing.
						if (pnode.EndTag == null || !OnlyNumber(pnode.Value))
							continue;

						pnode.EndTag.Value = pnode.Value;
						writer.Write("<h" + pnode.Value + ">");
						continue;
					case "/h":
						if (pnode.Value == null)
							continue;
						writer.Write("</h" + pnode.Value + ">");
						continue;

					case "list":
						// Both [list] and [list=1] open an ordered list; the value is not read.
						writer.Write("<ol>");
						continue;
					case "/list":
						writer.Write("</ol>");
						continue;

					case "img":
						// The end tag's Value is used as a flag. It is "" when the start has no
						// value, so [/img] closes the src attribute opened here and the text
						// between becomes the URL: [img]u[/img] gives <img src='u'/>. It is null
						// when the start has a value, so [img=u] writes a whole tag and [/img]
						// writes nothing. A valueless [img] without an end tag writes nothing.
						if (pnode.EndTag != null)
							pnode.EndTag.Value = pnode.Value == null ? "" : null;
						if(pnode.Value != null)
						{
							writer.Write("<img src='");
							writer.Write(HttpUtility.HtmlEncode(pnode.Value));
							writer.Write("'/>");
						}
						else if (pnode.EndTag != null)
							writer.Write("<img src='");
						continue;
					case "/img":
						if (pnode.Value != null)
							writer.Write("'/>");
						continue;

					case "sub":
						writer.Write("<sub>");
						continue;
					case "/sub":
						writer.Write("</sub>");
						continue;
					case "sup":
						writer.Write("<sup>");
						continue;
					case "/sup":
						writer.Write("</sup>");
						continue;
					case "s":
						writer.Write("<s>");
						continue;
					case "/s":
						writer.Write("</s>");
						continue;
					case "u":
						writer.Write("<u>");
						continue;
					case "/u":
						writer.Write("</u>");
						continue;
					case "i":
						writer.Write("<i>");
						continue;
					case "/i":
						writer.Write("</i>");
						continue;
					case "b":
						writer.Write("<b>");
						continue;
					case "/b":
						writer.Write("</b>");
						continue;

					case "url":
						writer.Write("<a href='");
						if(pnode.Value != null)
							writer.Write(HttpUtility.HtmlEncode(FilterLinkUrl(pnode.Value)));
						else
							writer.Write(HttpUtility.HtmlEncode(FilterLinkUrl(pnode.GetInnerText())));
						writer.Write("'>");
						continue;
					case "/url":
						writer.Write("</a>");
						continue;
					case "email":
						// Same value-or-inner-text rule as url, with a mailto: prefix and without
						// FilterLinkUrl.
						writer.Write("<a href='mailto:");
						if(pnode.Value != null)
							writer.Write(HttpUtility.HtmlEncode(pnode.Value));
						else
							writer.Write(HttpUtility.HtmlEncode(pnode.GetInnerText()));
						writer.Write("'>");
						continue;
					case "/email":
						writer.Write("</a>");
						continue;

					case "color":
						writer.Write("<font");
						if (pnode.Value != null)
						{
							writer.Write(" color='");
							writer.Write(HttpUtility.HtmlEncode(pnode.Value));
							writer.Write("'");
						}
						writer.Write(">");
						continue;
					case "/color":
						writer.Write("</font>");
						continue;

					case "face":
						writer.Write("<font");
						if (pnode.Value != null)
						{
							writer.Write(" name='");
							writer.Write(HttpUtility.HtmlEncode(pnode.Value));
							writer.Write("'");
						}
						writer.Write(">");
						continue;
					case "/face":
						writer.Write("</font>");
						continue;
					case "size":
						writer.Write("<font");
						if (pnode.Value != null)
						{
							// [size=3] gives <font size='3'>, while [size=12px] gives <font
							// style='font-size:12px'>.
							if(OnlyNumber(pnode.Value))
							{
								// 这里进行这个判断是因为编辑器在编辑HTML代码时使用了size属性
								writer.Write(" size='");
								writer.Write(HttpUtility.HtmlEncode(pnode.Value));
								writer.Write("'");
							}
							else
							{
								writer.Write(" style='font-size:");
								writer.Write(HttpUtility.HtmlEncode(pnode.Value));
								writer.Write("'");
							}
						}
						writer.Write(">");
						continue;
					case "/size":
						writer.Write("</font>");
						continue;

					case "align":
						// Without a value this writes an empty style attribute.
						writer.Write("<div style='");
						if (pnode.Value != null)
						{
							writer.Write("text-align:");
							writer.Write(HttpUtility.HtmlEncode(pnode.Value));
						}
						writer.Write("'>");
						continue;
					case "/align":
						writer.Write("</div>");
						continue;

					case "quote":
						writer.Write("<blockquote>");
						continue;
					case "/quote":
						writer.Write("</blockquote>");
						continue;

					case "pre":
						writer.Write("<pre>");
						continue;
					case "/pre":
						writer.Write("</pre>");
						continue;

					case "p":
						writer.Write("<p>");
						continue;
					case "/p":
						writer.Write("</p>");
						continue;

					case "table":
						writer.Write("<table>");
						continue;
					case "/table":
						writer.Write("</table>");
						continue;
					case "tr":
						writer.Write("<tr>");
						continue;
					case "/tr":
						writer.Write("</tr>");
						continue;
					case "td":
						writer.Write("<td>");
						continue;
					case "/td":
						writer.Write("</td>");
						continue;

					case "code":
						incode = true;
						writer.Write("<textarea class='ubb_tag_code' style='width:400px;height:240px;'>");
						continue;
					case "/code":
						incode = false;
						writer.Write("</textarea>");
						continue;

					default:
						// 无效标签
						writer.Write("[");
						writer.Write(pnode.Name);
						writer.Write("]");
						continue;
				}
			}

			return writer.ToString();
		}

		/// <summary>
		/// The scheme check runs on a copy with every character at or below space removed, so "
		/// java script:x" and "JavaScript:x" are both caught. javascript, vbscript and data URLs
		/// become "#". Any other input, including one without a colon, is returned unchanged with
		/// its original spacing.
		/// </summary>
		private static string FilterLinkUrl(string url)
		{
			StringBuilder builder = new StringBuilder();
			foreach (char c in url)
			{
				if (c > ' ')
					builder.Append(c);
			}
			string compact = builder.ToString();
			int colon = compact.IndexOf(':');
			if (colon == -1)
				return url;

			switch (compact.Substring(0, colon).ToLower())
			{
				case "javascript":
				case "vbscript":
				case "data":
					return "#";
			}

			return url;
		}

		private static string SafeSubstring(string code, int start, int len)
		{
			// Plain Substring; callers pass an in-range start and length.
			return code.Substring(start, len);
		}

		/// <summary>
		/// Tokenizes BBCode into an empty head node, then text and tag nodes in order, then an
		/// empty tail node. A tag is '[' followed by '/' or a letter, then more letters, then ']'
		/// or '='; a value runs from '=' to the first ']'. For "[color=red]x" this gives tag color
		/// with value red, then text x.
		/// </summary>
		private static BBCodeNode ParseHtmlCode(string htmlcode)
		{
			BBCodeNode headnode = new BBCodeNode();
			BBCodeNode lastnode = headnode;
			int len = htmlcode.Length;
			int lastpos = len - 1;
			int i = 0;

			while (i < len)
			{
				int start = htmlcode.IndexOf('[', i);
				// A '[' as the last character cannot start a tag, so the rest, including it, is
				// text.
				if (start == -1 || start == lastpos)
				{
					// 没有起始标签, 或标签的起始字符是最后一个字符
					// 最后一个文本节点, 文本节点结束
					InsertNode(BBCodeNode.CreateText(SafeSubstring(htmlcode, i, len - i)), ref lastnode);
					break;
				}

				int end = htmlcode.IndexOf(']', start);
				if (end == -1)
				{
					// 没有结束标签, 所有内容都作为文本内容
					// 最后一个文本节点, 文本节点结束
					InsertNode(BBCodeNode.CreateText(SafeSubstring(htmlcode, i, len - i)), ref lastnode);
					break;
				}

				// 起始标签之间的是文本节点
				if (start > i)
				{
					InsertNode(BBCodeNode.CreateText(SafeSubstring(htmlcode, i, start - i)), ref lastnode);
					i = start;
				}

				// start is below lastpos here, so start + 1 is in range.
				char ch = htmlcode[start + 1];
				if (ch != '/' && !char.IsLetter(ch))
				{
					// [*] needs ']' right after '*'. Any other non-letter after '[' emits those
					// two characters as text, and scanning resumes after them.
					if (ch == '*' && start + 2 == end)
					{
						InsertNode(BBCodeNode.CreateTag("*", null), ref lastnode);
						i = start + 3;
					}
					else
					{
						InsertNode(BBCodeNode.CreateText("[" + ch.ToString()), ref lastnode);
						i = start + 2;
					}
					continue;
				}

				// [xxx]
				// 查找属性
				int pos = i + 2;
				while (pos < len)
				{
					ch = htmlcode[pos];
					// Every character before pos is a letter, so this ']' is the first after '['
					// and equals end.
					if (ch == ']')
					{
						// 结尾了
						InsertNode(BBCodeNode.CreateTag(SafeSubstring(htmlcode, i + 1, (pos - i - 1)), null), ref lastnode);
						i = end + 1;
						break;
					}
					if (ch == '=')
					{
						// 有属性
						InsertNode(BBCodeNode.CreateTag(SafeSubstring(htmlcode, i + 1, (pos - i - 1)), SafeSubstring(htmlcode, pos + 1, (end - pos - 1))), ref lastnode);
						i = end + 1;
						break;
					}
					// Any other character stops the tag; i moves one past '[' and the rest is
					// scanned again.
					if (!char.IsLetter(ch))
					{
						// 不是字母, 则跳过这个开始标签
						i++;
						break;
					}
					pos++;
				}
			}

			// The tail node has null Name and Value, like the head, and is skipped by
			// BuildRelation and BBCode2HTML.
			lastnode.NextNode = new BBCodeNode();
			lastnode.NextNode.PrevNode = lastnode;
			return headnode;
		}

		/// <summary>
		/// An end tag pops open tags until one whose name matches the end tag's name after '/',
		/// ignoring case, and links it through EndTag; tags popped on the way stay unpaired. In
		/// [b][i]x[/b], [/b] pops [i] unpaired and then pairs with [b]. A stray end tag empties the
		/// stack. Each start tag's Parent is the tag on top of the stack.
		/// </summary>
		private static void BuildRelation(BBCodeNode headnode)
		{
			Stack stk = new Stack();
			for (BBCodeNode pnode = headnode; pnode != null; pnode = pnode.NextNode)
			{
				if (pnode.Name == null)
					continue;
				if (pnode.IsEndTag)
				{
					while (stk.Count > 0)
					{
						BBCodeNode pnode2 = (BBCodeNode)stk.Pop();
						if (string.Compare(pnode2.Name, 0, pnode.Name, 1, pnode2.Name.Length, true) == 0)
						{
							pnode2.EndTag = pnode;
							break;
						}
					}
				}
				else
				{
					if (stk.Count > 0)
					{
						pnode.Parent = (BBCodeNode)stk.Peek();
					}
					if (!pnode.IsClosed)
					{
						stk.Push(pnode);
					}
				}
			}
		}

		/// <summary>
		/// Appends node after lastnode and advances the caller's lastnode through the ref.
		/// </summary>
		private static void InsertNode(BBCodeNode node, ref BBCodeNode lastnode)
		{
			lastnode.NextNode = node;
			node.PrevNode = lastnode;
			lastnode = node;
		}

		/// <summary>
		/// True for null or empty, or when every character passes char.IsNumber, which also accepts
		/// Unicode numeric characters beyond 0-9.
		/// </summary>
		private static bool OnlyNumber(string str)
		{
			if (str == null || str.Length == 0)
				return true;

			foreach (char c in str)
			{
				if (!char.IsNumber(c))
					return false;
			}

			return true;
		}

		/// <summary>
		/// Text nodes have a null Name and their text in Value; tag nodes hold the name, with a
		/// leading '/' for end tags, and the text after '=' in Value.
		/// </summary>
		private class BBCodeNode
		{
			public string Name;
			public string Value;
			public BBCodeNode PrevNode;
			public BBCodeNode NextNode;
			public BBCodeNode EndTag;
			public BBCodeNode Parent;
			public bool IsClosed = false;

			public bool IsEndTag
			{
				get
				{
					if (Name == null)
						return false;

					if (Name.Length == 0)
						return false;

					if (Name[0] == '/')
						return true;

					return false;
				}
			}

			public static BBCodeNode CreateText(string txt)
			{
				BBCodeNode node = new BBCodeNode();
				node.Value = txt;
				return node;
			}

			public static BBCodeNode CreateTag(string name, string val)
			{
				BBCodeNode node = new BBCodeNode();
				node.Name = name;
				node.Value = val;
				return node;
			}

			/// <summary>
			/// Concatenates the values of the text nodes directly after this node, stopping at the
			/// first tag node, so it returns "" when a tag follows at once.
			/// </summary>
			public string GetInnerText()
			{
				StringBuilder builder = new StringBuilder();
				for (BBCodeNode pnode = NextNode; pnode != null; pnode = pnode.NextNode)
				{
					if (pnode.Name != null)
						break;

					if (pnode.Value != null)
						builder.Append(pnode.Value);
				}
				return builder.ToString();
			}
		}
	}
}
