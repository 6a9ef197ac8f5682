/*
 * Builds DOM nodes under a given XmlElement from an HTML string, without requiring well-formed
 * input. ParseHtml stores the source and a cursor on a fresh instance, then calls ParseIntoElement
 * repeatedly. ParseIntoElement turns text runs into text nodes and hands each '<' to
 * ParseIntoElement_1. ParseIntoElement_1 dispatches to the comment/CDATA/doctype handler, the '<?'
 * handler, or element creation, and recurses for element content. A TR, TD, TH or LI under the
 * wrong parent moves the shared ref element up to its parent, so it becomes a sibling. An end tag
 * stops the current level, and ParseHtml skips stray ones at the top. Text and attribute values
 * are decoded by ProcessEntities.
 */
using System;
using System.Xml;
using System.Diagnostics;
using System.Text;
namespace RTE.Impl
{
	/// <summary>
	/// 分析 html 文档树。
	/// 用这里的方法代替 IE 自身分析，以避免其在分析不符合正常 html 语法的文档时
	/// 所做的不恰当的处理。
	/// </summary>
	public class SafeHtmlParser
	{
		
		/// <summary>
		/// 只结束标记的元素
		/// </summary>
		const string const_closedtags=",LINK,META,BASE,BGSOUND,BR,HR,INPUT,PARAM,IMG,AREA,";

		/// <summary>
		/// Elements listed here get an empty text node when they end with no children, so
		/// XmlElement writes a separate end tag instead of a self-closing form; lookups use
		/// ","+NAME+",", so the line-break fragments between entries never match a name.
		/// </summary>
		const string const_opentags=",IFRAME,A,P,DIV,OBJECT,ADDRESS,BIG,BLOCKQUOTE,B,CAPTION,CENTER,CITE,CODE,\r\n\t\t\t\t\t\t\t\t\t"+
									",DD,DFN,DIR,DL,DT,EM,FONT,FORM,H1,H2,H3,H4,H5,H6,HEAD,HTML,I,LI,MAP,MENU,OL,OPTION,\r\n\t\t\t\t\t\t\t\t\t"+
									",PRE,SELECT,SMALL,STRIKE,STRONG,SUB,SUP,TABLE,TD,TEXTAREA,TH,TITLE,TR,TT,U,";

		/// <summary>
		/// Stop characters for ProcessEntities: an entity ends at ';', and a second '&amp;'
		/// restarts the search.
		/// </summary>
		static char[] chars1=new char[]{'&',';'};

		/// <summary>
		/// Owner document of the target element; every node is created through it so it can be
		/// appended to that tree.
		/// </summary>
		XmlDocument doc;
		string str;
		string strlower;
		int len;
		/// <summary>
		/// Shared cursor into str: every Read method advances it, every Peek method leaves it where
		/// it was, and callers rely on that split.
		/// </summary>
		int pos;

		public static void ParseHtml(XmlElement element,string xmlstring)
		{
			if(element==null)
				throw new ArgumentNullException("element");

			if(xmlstring==null)
				throw new ArgumentNullException("xmlstring");

			SafeHtmlParser p=new SafeHtmlParser();
			p.doc=element.OwnerDocument;
			p.str=xmlstring;
			// Lowercased copy used only to find "</script" case-insensitively; its indexes are
			// used on str.
			p.strlower=xmlstring.ToLower();
			p.len=xmlstring.Length;
			p.pos=0;

			// Each pass parses until an end tag or the end of input; a top-level end tag has no
			// open element to close, so it is skipped and parsing resumes.
			for(;;)
			{
				// Reset every pass because misplaced-tag handling can move the ref to a parent
				// element.
				XmlElement current=element;
				p.ParseIntoElement(ref current);
				if(p.pos<p.len)
				{
					p.SkipEndTag();
				}
				else
				{
					break;
				}
			}
		}

		#region constructor
		private SafeHtmlParser()
		{}
		#endregion

		#region common

		private XmlElement CreateElement(string name)
		{
			name=name.ToLower();
			try
			{
				if(name.IndexOf(":")==-1)
				{
					return doc.CreateElement(name);
				}else
				{
					string[] s=name.Split(new char[]{':'},2);
					string prflix=s[0];
					string theName=s[1];
					
					if(theName.IndexOf(":")!=-1)
						theName=theName.Replace(':','-');

					if(theName=="")doc.CreateElement(prflix);
					if(prflix=="")return doc.CreateElement(theName);

					return doc.CreateElement(prflix,theName,"http://unknownprefix/"+prflix);
				}
			}
			catch
			{
				// Any name XmlDocument rejects yields an element named "error", and parsing goes
				// on.
				return doc.CreateElement("error");
			}
		}

		/// <summary>
		/// Consumes "&lt;/name&gt;" with optional spaces before '&gt;'; if no name follows "&lt;/",
		/// only those two characters are consumed.
		/// </summary>
		private void SkipEndTag()
		{
			if(pos+1>len)return;
			if(str[pos]!='<' || str[pos+1]!='/')
				return;
			pos+=2;

			string name=PeekName();
			if(name!=null)
			{
				pos+=name.Length;
				ReadWhiteSpaces();
				if(pos<len && str[pos]=='>')
					pos++;
			}
		}

		/// <summary>
		/// Consumes the end tag only if it names tagName, ignoring case; otherwise pos is restored
		/// so an outer level can match it. In "&lt;b&gt;&lt;i&gt;x&lt;/b&gt;", the i level leaves
		/// "&lt;/b&gt;" for the b level.
		/// </summary>
		private void SkipEndTag(string tagName)
		{
			if(pos+1>len)return;
			if(str[pos]!='<' || str[pos+1]!='/')
				return;

			int posbak=pos;

			pos+=2;

			string name=PeekName();
			if(name!=null)
			{
				pos+=name.Length;
				ReadWhiteSpaces();
				if(pos<len && str[pos]=='>')
					pos++;

				if(0==string.Compare(name,tagName,true))
					return;
			}


			pos=posbak;
		}

		/// <summary>
		/// Runs until the end of input or the next "&lt;/"; the caller decides whether that end tag
		/// belongs to it.
		/// </summary>
		private void ParseIntoElement(ref XmlElement element)
		{
			int strlen=len;
			while(pos<strlen)
			{
				char ch=str[pos];
				if(ch=='<')
				{
					if(pos+1<strlen)
					{
						if(str[pos+1]=='/')
						{
							//结束标记
							return;
						}
					}

					ParseIntoElement_1(ref element);

					if(element==null)
						return;
				}
				else
				{
					string preWhiteSpaces= ReadWhiteSpaces();
					string text= PeekText();
					// When PeekText returns null, whitespace that was just consumed is kept as text
					// and lets the loop go on. Otherwise pos must move forward by one, or the loop
					// would never end.
					if(text==null)
					{
						//必须作这个处理，否则这就进入死循环，电脑就会越来越慢。。。
						if(preWhiteSpaces!=null)
						{
							element.AppendChild(doc.CreateTextNode(preWhiteSpaces));
							continue;
						}

						Debug.Fail("PeekText Return Null");
						pos++;
					}
					else
					{
						pos+=text.Length;
						element.AppendChild(doc.CreateTextNode(preWhiteSpaces+ProcessEntities(text)));
					}
				}
			}
		}

		/// <summary>
		/// Called with pos on '&lt;'. A '&lt;' at the end of input, or one not followed by '!', '?'
		/// or a name, becomes a literal "&lt;" text node.
		/// </summary>
		private void ParseIntoElement_1(ref XmlElement element)
		{
			int strlen=len;

			pos++; // skip <
			string parentName=element.LocalName.ToUpper();

			if(pos < strlen)
			{
				
				char ch1=str[pos];
				if(ch1=='!')
				{
					pos++; //skip !
					ParseIntoElement_1_1(element);
					return;
				}
				else if(ch1=='?')
				{
					pos++; //skip ?
					ParseIntoElement_1_2(element);
					return;
				}
				else
				{
				
					string name1=PeekName();

					if(name1!=null)
					{
						bool misplaced=false;
						switch(name1.ToUpper())
						{
							case "TR":
								if(parentName!="TABLE" && parentName!="TBODY" && parentName!="THEAD" && parentName!="TFOOT")
									misplaced=true;
								break;

							case "TD":
							case "TH":
								if(parentName!="TR" && parentName!="TABLE" && parentName!="TBODY" && parentName!="THEAD" && parentName!="TFOOT")
									misplaced=true;
								break;

							case "LI":
								if(parentName!="UL" && parentName!="OL" && parentName!="DIR" && parentName!="MENU")
									misplaced=true;
								break;
							
						}

						// pos goes back onto '<' and the ref moves to the parent, whose loop
						// re-reads the tag. "<tr><td>a<td>b" thus gives two sibling TDs in the TR
						// rather than a nested one.
						if(misplaced && element.ParentNode is XmlElement)
						{
							pos--;
							element=element.ParentNode as XmlElement;
							return;
						}

						XmlElement ele1=CreateElement(name1);

						string name=ele1.LocalName.ToUpper();

						element.AppendChild(ele1);
						pos+=name1.Length;

						// Reads attributes until the next non-space character cannot start a name,
						// normally '/' or '>'.
						ParseAttributes(ele1);

						if(pos>=strlen)return;
						ch1=str[pos];

						// Self-closing form such as "<br/>": the element gets no content.
						if(ch1=='/')
						{
							pos++;
							if(pos<strlen && str[pos]=='>')
								pos++;

							return;
						}

						// If neither '/' nor '>' follows, content parsing starts at that
						// character.
						if(ch1=='>')
							pos++;

						if(pos>=strlen)return;
						// Void elements take no content and no end tag is consumed for them here.
						if(const_closedtags.IndexOf(","+name+",")!=-1)
							return;

						if(name=="SCRIPT")
						{
							// Script text is taken raw up to the next "</script", ignoring case,
							// so tags inside it are not parsed.
							int p1=strlower.IndexOf("</script",pos);
							string scriptText;
							if(p1==-1)
							{
								//不支持 js 注释中的连接：例如  /* <...> 
								scriptText=ReadToEnd();
							}
							else
							{
								//不支持 js 字串中的连接： var str="........<...>.............."
								if(p1==pos)
								{
									scriptText="";
								}
								else
								{
									scriptText=str.Substring(pos,p1-pos);
									pos=p1;
								}
							}

							// AJAX 的时候可以使用 CDATA 来防止大部分 xml 的错误
							// 并能减少数据的传输量。
							scriptText=scriptText
								.Replace(@"/*<![CDATA[*/","")
								.Replace(@"/*]]>*/","")
								.Trim()
								.Replace("]]>","]]&gt;");

							//可能内容中含有 CDATA 结束标记  "]]>" 要进行处理，
							ele1.AppendChild(doc.CreateTextNode("/*"));
							ele1.AppendChild(doc.CreateCDataSection("*/\r\n"+scriptText+"\r\n/*"));
							ele1.AppendChild(doc.CreateTextNode("*/"));
						}
						else
						{
							// ele1 is passed by ref, and after a misplaced child it can refer to
							// an ancestor.
							ParseIntoElement(ref ele1);

							if(ele1==null)
							{
								return;
							}

							if(const_opentags.IndexOf(","+name+",")!=-1)
							{
								if(ele1.ChildNodes.Count==0)
								{
									ele1.AppendChild(doc.CreateTextNode(""));
								}
							}
						}

					
						// IE 对没有结束标记的元素会添加一个结束标记
						// 这里不管
						SkipEndTag(name1);
						return;
					}
				}
			}
			// '<' 被当作普通字符
			element.AppendChild(doc.CreateTextNode("<"));
		}

		/// <summary>
		/// A bare attribute gets its own name as value, so "checked" becomes checked="checked";
		/// "a=&gt;" gives an empty value.
		/// </summary>
		private void ParseAttributes(XmlElement element)
		{
			while(pos<len)
			{
				ReadWhiteSpaces();
				string name= PeekName();
				if(name==null)return;

				pos+=name.Length;
			
				ReadWhiteSpaces();
				if(pos>=len)
				{
					SetAttribute(element,name,name);
					return;
				}

				if( str[pos]=='=' )
				{
					//as <emthod=xxx ...>
					string val;
					pos++;
					ReadWhiteSpaces();
					if(pos>=len)
					{
						SetAttribute(element,name,name);
						return;
					}
					char ch=str[pos];
					if(ch=='"' || ch=='\'')
					{
						pos++;
						// Stops at the closing quote or '>', both consumed, or at an earlier '<',
						// where pos stays so it can start a tag.
						val=ReadToEndOrLessThenOr('>',ch);
						if(pos<len && str[pos]==ch)pos++;
					}
					else
					{
						if(ch=='>')
							val=null;
						else
							val=ReadAttributeValueWithoutQuot();
					}

					if(val==null)
					{
						//value is null
						val="";
					}
					else
					{
						val=ProcessEntities(val);
					}

					SetAttribute(element,name,val);
				}
				else
				{
					SetAttribute(element,name,name);
				}
			}
		}

		/// <summary>
		/// The prefix is dropped and no namespace is used, so "xml:lang" sets "lang" and "x:" sets
		/// "x"; a repeated name overwrites the earlier value.
		/// </summary>
		private void SetAttribute(XmlElement element,string name,string val)
		{
			name=name.ToLower();
			if(name.IndexOf(':')==-1)
			{
				element.SetAttribute(name,val);
			}
			else
			{
				string[] keys=name.Split(new char[]{':'},2);
				string prflix=keys[0];
				name=keys[1];
				if(prflix=="")
				{
					element.SetAttribute(name,val);
				}
				else if(name=="")
				{
					element.SetAttribute(prflix,val);
				}
				else
					element.SetAttribute(name,val);
			}
		}

		/// <summary>
		/// Unquoted values end at whitespace or '&gt;'; null when nothing was read.
		/// </summary>
		private string ReadAttributeValueWithoutQuot()
		{
			int start=pos;
			for(;pos<len;pos++)
			{
				char ch=str[pos];
				if(ch=='>')
				{
					break;
				}
				if(char.IsWhiteSpace(ch))
				{
					break;
				}
			}
			if(start==pos)return null;
			return str.Substring(start,pos-start);
		}

		private void ParseIntoElement_1_1(XmlElement element)
		{
			int strlen=len;
			
			// CDATA content runs to "]]>" or to an earlier '<', whichever comes first.
			if(0==string.Compare(str,pos,"[CDATA[",0,7,true))
			{
				pos+=7;
				element.AppendChild(doc.CreateCDataSection(ReadToEndOrLessThenOr("]]>")));
			}
			else if(0==string.Compare(str,pos,"--",0,"--".Length,true))
			{
				//忽略了错误的注释，如 <!-- XXXXXX-->
				pos+=2;
				// pos ends one past the start of "-->", and the pos+=2 below steps over the
				// remaining "->".
				string comment=ReadToEndOr("-->");
				// XML comments may not contain "--" or end with '-', so "a--b-" becomes " a- -b-
				// ".
				if(comment.IndexOf("--")!=-1)comment=comment.Replace("--","- -");
				if(comment.StartsWith("-") || comment.EndsWith("-"))comment=" "+comment+" ";
				element.AppendChild(doc.CreateComment(comment));
				pos+=2;
			}
			else
			{
				string name=PeekName();
				if(name!=null)
				{
					pos+=name.Length;
					try
					{
						// The text up to '>' is passed as the internal subset; a DOCTYPE the
						// document refuses is silently dropped.
						element.AppendChild(doc.CreateDocumentType(name,null,null,ReadToEndOrLessThenOr('>')));
					}
					catch
					{
					}
				}
				else element.AppendChild(doc.CreateTextNode("<!"));
                
				//because IE abort in <! !> mode
			}
		}

		/// <summary>
		/// Only the name after "&lt;?" is consumed; the characters after it are parsed by the
		/// caller as ordinary content.
		/// </summary>
		private void ParseIntoElement_1_2(XmlElement element)
		{
			int strlen=len;

			String name=PeekName();
			if(name!=null)
			{
				pos+=name.Length;
			}
			else element.AppendChild(doc.CreateTextNode("<?"));
		}
		
		#endregion

		#region ReadTo

		/// <summary>
		/// This method returns the rest of the string
		/// </summary>
		/// <returns>the rest of the string</returns>
		private string ReadToEnd()
		{
			if(pos<len)
			{
				string tmp=str.Substring(pos);
				pos=len;
				return tmp;	
			}
			else return "";
		}

		private string ReadToEndOr(char find)
		{
			if(pos<len)
			{
				int i=str.IndexOf(find,pos);
				if(i==-1)
				{
					return ReadToEnd();
				}
				else
				{
					string tmp=str.Substring(pos,i-pos);
					// The found character is consumed, but not returned.
					pos=i+1;
					return tmp;		
				}
			}
			else return "";
		}

		private string ReadToEndOr(string find)
		{
			if(pos<len)
			{
				int i=str.IndexOf(find,pos);
				if(i== -1)return ReadToEndOrLessThen();

				string tmp=str.Substring(pos,i-pos);
				// pos moves only one past the start of the match; callers must skip the rest of
				// find themselves.
				pos=i+1;
				return tmp;
			}
			else return "";
		}

		/// <summary>
		/// Stops at the first of finds, or at an earlier '&lt;'. A found terminator is consumed; a
		/// '&lt;' is left at pos so it can start a tag.
		/// </summary>
		private string ReadToEndOrLessThenOr(params char[] finds)
		{
			if(pos<len)
			{
				int i=str.IndexOfAny(finds,pos);
				if(i==-1)return ReadToEndOrLessThen();

				int j=str.IndexOf('<',pos,i-pos);
				if(j!=-1)
				{
					//		abcd<efgh' '
					//  pos--^   ^---i
					i=j;
				}
				
				string tmp=str.Substring(pos,i-pos);
				pos=(j!=-1)?i:i+1;

				return tmp;
			}
			else return "";
		}


		private string ReadToEndOrLessThenOr(char find)
		{
			if(pos<len)
			{
				int i=str.IndexOf(find,pos);
				if(i==-1)return ReadToEndOrLessThen();

				int j=str.IndexOf('<',pos,i-pos);
				if(j!=-1)
				{
					//		abcd<efgh' '
					//  pos--^   ^---i
					i=j;
				}
				
				string tmp=str.Substring(pos,i-pos);
				// Unlike the params overload, pos moves one past the stop position even when it is
				// a '<'.
				pos=i+1;

				return tmp;
			}
			else return "";
		}

		private string ReadToEndOrLessThenOr(string find)
		{
			if(pos<len)
			{
				int i=str.IndexOf(find,pos);
				if(i==-1)return ReadToEndOrLessThen();
				
				int j=str.IndexOf('<',pos,i-pos);
				if(j!=-1)i=j;

				string tmp=str.Substring(pos,i-pos);
				// On a match pos moves past all of find: reading "ab]]>c" from 'a' returns "ab"
				// and leaves pos on 'c'.
				pos=(j!=-1)?i:i+find.Length;
				return tmp;
			}
			else return "";
		}

		/// <summary>
		/// Returns text up to the next '&lt;' and leaves pos on it; it returns "" when already on
		/// '&lt;' or at the end.
		/// </summary>
		private string ReadToEndOrLessThen()
		{
			if(pos<len)
			{
				if(str[pos]=='<')return "";
				int i=str.IndexOf('<',pos);
				if(i!=-1)
				{
					string tmp=str.Substring(pos,i-pos);
					pos=i;
					return tmp;	
				}
				else
				{
					string tmp=str.Substring(pos);
					pos=len;
					return tmp;	
				}
			}
			else return "";
		}

		/// <summary>
		/// Returns null, not "", when no whitespace is at pos.
		/// </summary>
		private string ReadWhiteSpaces()
		{
			string str0=PeekWhiteSpaces();
			if(str0==null)return null;
			pos+=str0.Length;
			return str0;
		}

		#endregion

		#region Peek


		private string PeekWhiteSpaces()
		{
			int strlen=len;
			int pos2=pos;
			while(pos2<strlen)
			{
				char ch=str[pos2];
				if(char.IsWhiteSpace(ch))
				{
					pos2++;
				}
				else
				{
					break;
				}
			}

			if(pos2==pos)
			{
				return null;
			}
			return str.Substring(pos,pos2-pos);
		}

		/// <summary>
		/// 跳过空格后预读名称，pos 不改变。
		/// Warning !: W3C 的 valid xml declare 中
		///				label 和 attr 的名子开头(前面)不能有空格
		/// </summary>
		private string PeekName(out string whiteSpaces)
		{
			int pos2=pos;
			whiteSpaces=ReadWhiteSpaces();
			string str1= PeekName();
			pos=pos2;
			return str1;
		}

		/// <summary>
		/// A name starts with an ASCII letter and continues with ASCII letters, digits, '_', '-',
		/// '.' or ':'; "div id" gives "div". Any other character ends it, and pos is not moved.
		/// </summary>
		private string PeekName()
		{
			int strlen=len;
			if(pos>=strlen)return null;
			char ch=str[pos];
			//W3C 的 valid xml declare 中
			//label 开头(前面)不能有空格
			//                          attr

			if( ch>='a' && ch<='z' || ch>='A' && ch<='Z' )
			{
				int pos2=pos+1;
				while(pos2<strlen)
				{
					ch=str[pos2];
					//< div id ="xx">: empty begin is not valid
					//< div id= "xx" >:"xx"

					// VALID NAME STR
					if(ch>='a' && ch<='z' ||
						ch>='A' && ch<='Z' ||
						ch>='0' && ch<='9' ||
						ch=='_' ||
						ch=='-' ||
						ch=='.' ||
						ch==':')
					{
						pos2++;
					}
					else
					{
						break;
					}
				}
				return str.Substring(pos,pos2-pos);
			}
			else return null;
		}

		
		/// <summary>
		/// Peek text and not read
		/// </summary>
		private string PeekText()
		{
			StringBuilder sb=new StringBuilder();
			int start=pos;
			sb.Append(ReadToEndOrLessThen());
			//为保证 pos 属性不改变,rollback
			pos=start;
			// Null signals that pos is on '<' or at the end, which ParseIntoElement handles
			// separately.
			if(sb.Length==0)return null;
			return sb.ToString();
		}
		#endregion

		#region Parse Entities

		/// <summary>
		/// index1 marks the start of text not yet copied into sb; unknown or unterminated entities
		/// are copied unchanged.
		/// </summary>
		public static string ProcessEntities(string html)
		{
			//Do not use this Entities
			//::www.w3.org/TR/html4/sgml/entities.html#h-24.3.1
			//http://www.w3schools.com/html/html_entities.asp
			// must & is the first entity,'%26#;%26#;gt%3B' 
			// must be sigle

			// can't handel '&amp#;x-%64;#%6C;#%77' 


			if(html==null)return null;
			if(html=="")return "";


			StringBuilder sb=new StringBuilder();
			int strlen=html.Length;
			int index1=0,index2;
			int pos=html.IndexOf('&');
			while(pos!=-1)
			{
				// From each '&', the search goes to the next '&' or ';'. A second '&' comes first
				// in "a & b &lt;", so the text up to it is copied unchanged and the search
				// restarts there.
				index2=html.IndexOfAny(chars1,pos+1);
				if(index2==-1)
				{
					break;
				}
				if(html[index2]=='&')
				{
					sb.Append(html,index1,index2-index1);
					index1=index2;
					pos=index2;
				}
				else
				{
					//&lt;
					//pos   i
					if(index1!=pos)sb.Append(html,index1,pos-index1);
					// The entity runs from '&' through ';' inclusive, so "&lt;" is passed whole to
					// ProcessEntity.
					sb.Append(ProcessEntity(html.Substring(pos,index2+1-pos)));
					index1=index2+1;
					// A ';' at the very end leaves nothing more to copy.
					if(index1>=strlen)break;
					pos=html.IndexOf('&',index1);
				}
			}
			// Copies the tail after the last entity, including an '&' with no ';' after it.
			if(index1<strlen)sb.Append(html,index1,strlen-index1);
			return sb.ToString();
		}

		private static string ProcessEntity(string entity)
		{
			string _entity=entity.ToLower();
			// The five named entities are matched ignoring case; "&nbsp;" becomes U+00A0, and
			// other names such as "&copy;" stay as written.
			switch(_entity)
			{
				///<summary>&quot;</summary>
				case "&quot;":
					return new string((char)0x22,1);

				///<summary>&amp;</summary>
				case "&amp;":
					return new string((char)0x26,1);

				///<summary>&lt;</summary>
				case "&lt;":
					return new string((char)0x3c,1);
					
				///<summary>&gt;</summary>
				case "&gt;":
					return new string((char)0x3e,1);

				///<summary>&nbsp;</summary>
				case "&nbsp;":
					return new string((char)0xa0,1);
					
			}

			// entity is at least "&;", so index 1 always exists.
			if(entity[1]=='#')
			{
				//&#...;
				if(entity.Length==3)return "&#;";
					
				try
				{
					// A numeric entity is parsed as a decimal short and cast to char, so "&#65;"
					// gives "A". Hex forms and values out of range fail to parse, and the entity
					// is returned as written.
					return ((char)short.Parse(entity.Substring(2,entity.Length-3))).ToString();
				}
				catch
				{
					return entity;
				}
			}

			return entity;
		}
		#endregion

	}











}
