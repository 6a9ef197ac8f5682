using System;
using System.Collections;
using System.Text;

namespace RTE
{
/// <summary>
/// HtmlCode reads and writes the public _htmlcode field directly, so both always hold the same
/// value.
/// </summary>
public class RTEFilterEventArgs : EventArgs
{
	public string _htmlcode;
	public string HtmlCode
	{
		get {return _htmlcode; }
		set {_htmlcode = value;}
	}
	
	public RTEFilterEventArgs()
	{
	}
}	
	
	
	
	
/// <summary>
/// Settings are public fields read during each Apply. The defaults strip script, strip outer
/// document tags and encode entities, and leave URL rewriting and the check delegates off.
/// </summary>
internal class RTEFilter
{
    public RTEFilterOption Option = RTEFilterOption.None;
	public bool AllowScriptCode = false;
	public bool EditCompleteDocument = false;
	public bool UseHTMLEntities = true;
    public RTEURLType URLType = RTEURLType.Default;

    public CheckTagFunction CheckTag;
    public CheckAttrFunction CheckAttr;
    public CheckStyleFunction CheckStyle;
		
	/// <summary>
	/// Null input returns an empty string. Script and outer-tag removal run before the delegate
	/// checks, so those checks never see removed nodes; entity encoding comes last before output.
	/// </summary>
	public string Apply(string htmlcode)
	{
		if(htmlcode == null) return "";

		FilterNode headnode = ParseHtmlCode(htmlcode);
		//BuildRelation必须在所有的修改操作以前进行，不然就要在每个操作完成后重新构造一次关系，写起来麻烦，也不利于性能
		BuildRelation(headnode);
		if(!AllowScriptCode) RemoveScriptCode(headnode);
		if(!EditCompleteDocument) RemoveOuterCode(headnode);
		if(CheckTag != null || CheckAttr != null || CheckStyle != null) DoCheckTagAttrStyle(headnode);
		if(URLType != RTEURLType.Default) DoFixURLType(headnode);
		if(UseHTMLEntities) DoEncodeToEntity(headnode);

        // In BBCode mode the processed list is handed to BBCodeConverter instead of being rendered
        // as HTML.
        if (Option == RTEFilterOption.HTML2BBCode)
        {
            return HTML2BBCode(headnode);
        }

        return Render(headnode);
	}


    private String HTML2BBCode(FilterNode headnode)
    {
        return BBCodeConverter.HTML2BBCode(headnode);
    }
	


	private void DoFixURLType(FilterNode headnode)
	{
		//初始化绝对路径，相对路径分析需要这些变量
		string path = System.Web.HttpContext.Current.Request.Url.ToString();
		string[] urlpart = path.Split(new char[]{'#'})[0].Split(new char[]{'?'})[0].Split('/');
		//http://subdomain.domain.com
		//使用url.Substring(host.Length)就可以得到绝对路径
		string host = string.Join("/", urlpart, 0, 3);
		//http://subdomain.domain.com/../../current/
		//使用方法同上
		string folder = string.Join("/", urlpart, 0, urlpart.Length - 1) + "/";
		
		for(FilterNode node = headnode; node != null ; node = node.NextNode)
		{
			FilterElement el = node as FilterElement;
			if(el == null) continue;
			for(FilterNode attrnode = el.HeadAttribute; attrnode != null ; attrnode = attrnode == null ? el.HeadAttribute : attrnode.NextNode)
			{
				FilterAttribute attr = (FilterAttribute)attrnode;
				string attrvalue = attr.Value;
				if(Util.IsNullOrEmpty(attrvalue)) continue;
				// Only src and href attributes with a non-empty value are rewritten.
				if(attr.NameLower != "src" && attr.NameLower != "href") continue;

				if(URLType == RTEURLType.SiteRelative)
				{
					//已经是相对路径，则不处理
					if(attrvalue.StartsWith("javascript:")) continue;
					if(attrvalue.StartsWith("mailto:")) continue;
					if(attrvalue.IndexOf("://") == -1) continue;//类似这样的已经是相对路径的、不安全的url
					if(attrvalue.Length < host.Length + 1) continue;
					if(attrvalue[host.Length] != '/') continue;
					if(!attrvalue.StartsWith(host)) continue;
					attr.Value = attrvalue.Substring(host.Length);
				}
				else if(URLType == RTEURLType.Absolute)
				{
					if(attrvalue.IndexOf("://") != -1) continue;
					if(attrvalue[0] == '#') continue;
					int colon = attrvalue.IndexOf(':');
					if(colon != -1 && attrvalue.IndexOfAny(new char[]{'/', '?', '#'}, 0, colon) == -1) continue;
					if(attrvalue[0] == '/') attr.Value = host + attrvalue; else attr.Value = folder + attrvalue;
				}
			}
		}
	}


    private void DoCheckTagAttrStyle(FilterNode headnode)
    {
        // When neither the attribute nor the style delegate is set, the attribute loop is skipped
        // entirely.
        bool HasAttrTest = false;
        if(CheckAttr != null) HasAttrTest = true;
        else if(CheckStyle != null) HasAttrTest = true;

        for(FilterNode node = headnode; node != null ; node = node.NextNode)
        {
            FilterElement el = node as FilterElement;
            if(el == null) continue;
            if(CheckTag != null && !CheckTag(el.NameLower))
            {
                //删除不安全的元素节点
                node = el.PrevNode;
                el.Remove(el.IsTSS());
                continue;
            }
            if(!HasAttrTest) continue;
            FilterNode attrnode = el.HeadAttribute;
            // After a removal, attrnode is set to the removed attribute's PrevNode. When that is
            // null because the first attribute was removed, the step at the loop's end restarts
            // from HeadAttribute.
            while(attrnode != null)
            {
                FilterAttribute attr = (FilterAttribute)attrnode;
                if(CheckAttr != null && !CheckAttr(el.NameLower, attr.NameLower, attr.ValueLower))
                {
                    //删除不安全的元素属性
                    attrnode = attr.PrevNode;
                    el.RemoveAttribute(attr);
                }
                else if(CheckStyle != null && attr.NameLower == "style")
                {
                    string[] style = attr.Value.Split(new char[]{';'});
                    bool modified = false;
                    for(int i = 0; i < style.Length; i ++)
                    {
                        string cssitem = style[i].Trim();
                        if(cssitem.Length == 0)
                        {
                            //过滤多余的分号，即连续出现的两个或以上的分号
                            style[i] = null;
                            continue;
                        }
                        string[] kv = cssitem.Split(new char[]{':'}, 2);
                        if(kv.Length == 1)
                        {
                            //删除格式不符合CSS规范的代码
                            style[i] = null;
                            modified = true;
                            continue;
                        }
                        string k = kv[0].Trim().ToLower();
                        string v = kv[1].Trim().ToLower();
                        if(k.Length == 0 || v.Length == 0)
                        {
                            style[i] = null;
                            modified = true;
                            continue;
                        }
                        else if(!CheckStyle(el.NameLower, k, v))
                        {
                            //删除不安全的CSS属性
                            style[i] = null;
                            modified = true;
                            continue;
                        }
                    }
                    if(modified)
                    {
                        StringBuilder havenone = new StringBuilder();
                        foreach(string cssitem in style)
                        {
                            if(cssitem == null || cssitem.Length == 0) continue;
                            if(havenone.Length != 0) havenone.Append(";");
                            havenone.Append(cssitem);
                        }
                        attr.Value = havenone.ToString();
                    }
                }
                //移动到下一个属性节点
                attrnode = attrnode == null ? el.HeadAttribute : attrnode.NextNode;
            }
        }
    }


    /// <summary>
    /// Calls EncodeToEntity on every node except direct children of a script element, using the
    /// Parent links set by BuildRelation.
    /// </summary>
    private void DoEncodeToEntity(FilterNode headnode)
    {
        for(FilterNode node = headnode; node != null ; node = node.NextNode)
        {
            FilterElement parent = node.Parent;
            //script中的特殊字符不需要VisibleHtmlEncode
            if(parent != null && parent.NameLower == "script") continue;
            node.EncodeToEntity();
        }
    }


    /// <summary>
    /// html and body are removed with Remove(false), and the other listed document-level tags with
    /// Remove(true). Moving the cursor to PrevNode first means the node that followed is still
    /// visited.
    /// </summary>
    private void RemoveOuterCode(FilterNode headnode)
    {
        for(FilterNode node = headnode; node != null ; node = node.NextNode)
        {
            FilterElement el = node as FilterElement;
            if(el == null) continue;
            switch(el.NameLower)
            {
                case "html" :
                case "body" :
                    node = el.PrevNode;
                    el.Remove(false);
                    break;
                case "!doctype" :
                case "head" :
                case "title" :
                case "meta" :
                case "base" :
                case "basefont" :
                    node = el.PrevNode;
                    el.Remove(true);
                    break;
                default :
                    continue;
            }
        }
    }
		

    /// <summary>
    /// Removes script, link and style elements. On every other element it drops attributes whose
    /// name begins with "on", attributes whose lowercased value contains javascript: or vbscript:,
    /// and style attributes mentioning behavior or expression.
    /// </summary>
    private void RemoveScriptCode(FilterNode headnode)
    {
        for(FilterNode node = headnode ; node != null ; node = node.NextNode)
        {
            FilterElement el = node as FilterElement;
            if(el == null) continue;
            if(el.NameLower == "script" || el.NameLower == "link")
            {
                node = el.PrevNode;
                el.Remove(true);
            }
            else if(el.NameLower == "style")
            {
                if(el.EndTag == null)
                {
                    node = el.PrevNode;
                    el.Remove(true);
                }
                else
                {
                    node = el.PrevNode;
                    el.Remove(true);
                }
            }
            else
            {
                for(FilterNode attrnode = el.HeadAttribute ; attrnode != null; attrnode = attrnode == null ? el.HeadAttribute : attrnode.NextNode)
                {
                    FilterAttribute attr = (FilterAttribute)attrnode;
                    if(attr.NameLower[0] == 'o' && attr.NameLower[1] == 'n')
                    {
                        attrnode = attr.PrevNode;
                        el.RemoveAttribute(attr);
                    }
                    else
                    {
                        // An attribute without a value is kept once it has passed the "on" check.
                        if(attr.Value == null) continue;
                        if(attr.ValueLower.IndexOf("javascript:") != -1 || attr.ValueLower.IndexOf("vbscript:") != -1)
                        {
                            attrnode = attr.PrevNode;
                            el.RemoveAttribute(attr);
                        }
                        else if(attr.NameLower == "style")
                        {
                            if(attr.ValueLower.IndexOf("behavior") != -1 || attr.ValueLower.IndexOf("expression") != -1)
                            {
                                attrnode = attr.PrevNode;
                                el.RemoveAttribute(attr);
                            }
                        }
                    }
                }
            }
        }
    }
		
		

    /// <summary>
    /// Concatenates each node's WriteHtmlCode output from head to tail; the base head and tail
    /// append their RawCode, which is null for them and so adds nothing.
    /// </summary>
    private static string Render(FilterNode headnode)
    {
        StringBuilder builder = new StringBuilder();
        for(FilterNode node = headnode ; node != null ; node = node.NextNode) node.WriteHtmlCode(builder);
        return builder.ToString();
    }
		



    /// <summary>
    /// Walks the list once with a stack of open elements. Each node's Parent is the element on top
    /// of the stack when the node is reached, and unclosed start tags are pushed. An end tag pops
    /// until it finds a start tag of the same name and becomes that tag's EndTag. E.g.
    /// &lt;div&gt;&lt;p&gt;text&lt;/div&gt; pops p and then div, so p gets no EndTag. An end tag
    /// with no matching start tag empties the stack.
    /// </summary>
    private static void BuildRelation(FilterNode headnode)
    {
        Stack stack = new Stack();
        for(FilterNode node = headnode ; node != null ; node = node.NextNode)
        {
            if(stack.Count > 0)
            {
                node.Parent = (FilterElement)stack.Peek();
            }
            FilterElement el = node as FilterElement;
            if(el == null) continue;
            if(el.IsEndTag)
            {
                //将沿途的不是以这个结束节点结尾的开始节点弹出堆栈
                while(stack.Count > 0)
                {
                    FilterElement top = (FilterElement)stack.Pop();
                    if(top.NameLower == el.NameLower)
                    {
                        top.EndTag = el;
                        break;
                    }
                }
            }
            else if(!el.IsClosed)
            {
                //闭合标记和单字符元素没有匹配关系，所以则不应该被插入到堆栈中
                stack.Push(el);
            }
        }
    }


    private static string SafeSubstring(string code, int start, int len)
    {
        return code.Substring(start, len);
    }

    /// <summary>
    /// Scans left to right and emits text, comment, server-block and element nodes, with each
    /// element's raw text running from '&lt;' to the next '&gt;'. A '&lt;' that is last in the
    /// input, or is never followed by '&gt;', ends parsing with the remainder kept as text.
    /// </summary>
    public FilterNode ParseHtmlCode(string htmlcode)
    {
        FilterNode headnode = new FilterNode();
        FilterNode lastnode = headnode;

        int codelen = htmlcode.Length;
        for(int pos = 0; pos < codelen ; )
        {
            //开始分析代码，接下来可能是一个标签（包括开始和结束标签），也可能是一个注释或者是{%%}代码
            //也可能仅仅是一串文字，这时候就将该文字插入到链表中并且结束分析返回
            int next = htmlcode.IndexOf('<', pos);
            if(next == -1 || next == codelen - 1)
            {
                InsertNode(new FilterText(SafeSubstring(htmlcode, pos, codelen - pos)), ref lastnode);
                break;
            }
            if(next > pos)
            {
                InsertNode(new FilterText(SafeSubstring(htmlcode, pos, next - pos)), ref lastnode);
                pos = next;
            }
            int end;
            //处理注释、Server标签以及不完整的标签
            char c = htmlcode[next + 1];
            // A '</' falls through to the element path, so FilterElement parses end tags the same
            // way as start tags.
            if(c == '/')
            {
                //不解析这里的闭合标记，闭合标记应该在元素节点的解析中被确定
                //实际上的闭合标记应该和开始标记一样的处理
            }
            else if(c == '!')
            {
                // Only "<!--" starts a comment, which runs through "-->" or to the end of the
                // input if unclosed. Other "<!" forms such as <!DOCTYPE fall through to the
                // element path.
                if(next + 3 < codelen && htmlcode[next + 2] == '-' && htmlcode[next + 3] == '-')
                {
                    //是注释
                    end = htmlcode.IndexOf("-->", next + 3);
                    if(end != -1) end += 3; else end = codelen;
                    InsertNode(new FilterComment(SafeSubstring(htmlcode, next, end - next)), ref lastnode);
                    pos = end;
                    continue;
                }
            }
            else if(c == '%' || c == '?')
            {
                //是服务器端标签
                end = (next + 3 >= codelen) ? -1 : htmlcode.IndexOf(c + ">", next + 3);
                // <%...%> and <?...?> blocks are kept verbatim as FilterOhter nodes, closing at
                // the first matching character followed by '>' after the opener, or at the end of
                // the input.
                if(end != -1) end += 2; else end = codelen;
                InsertNode(new FilterOhter(SafeSubstring(htmlcode, next, end - next)), ref lastnode);
                pos = end;
                continue;
            }
            else if(!char.IsLetter(c))
            {
                //看上去有点像标签，但是又不是标签，换句话说就是错误的编码，对这些错误的代码直接使用文本节点对待
                FilterNode newin = new FilterText("<" + c);
                // E.g. "a < b" gives the text "a ", then a text node "< ", and parsing resumes
                // after the space.
                InsertNode(newin, ref lastnode);
                pos = next + 2;
                continue;
            }

            //是标签
            //处理不完整的标记
            end = htmlcode.IndexOf('>', next + 1);
            if(end == -1)
            {
                //看上去像一个标记的开始，但是又不是一个标签，所以就直接当成文本
                InsertNode(new FilterText(SafeSubstring(htmlcode, pos, codelen - pos)), ref lastnode);
                break;
            }
            end ++;
            FilterElement le = new FilterElement(SafeSubstring(htmlcode, pos, end - pos));
            // Text that FilterElement does not accept as valid is not inserted at all, because pos
            // still advances past it.
            if(le.IsValid)
            {
                InsertNode(le, ref lastnode);
                // For elements where IsTSS() is true, everything up to the matching close tag
                // (found case-insensitively) is stored as one FilterOhter node, so its contents
                // are not parsed as tags. The close tag itself is parsed on the next iteration.
                if(le.IsTSS())
                {
                    next = htmlcode.IndexOf("</" + le.NameLower + ">", end, StringComparison.OrdinalIgnoreCase);
                    if(next != -1)
                    {
                        InsertNode(new FilterOhter(SafeSubstring(htmlcode, end, next - end)), ref lastnode);
                        end = next;
                    }
                }
            }		
            pos = end;
        }

        //头节点是一个不起作用的节点，NextNode指向真正的第一个HTML节点
        //在链表的末尾加上一个空节点
        lastnode.NextNode = new FilterNode();
        lastnode.NextNode.PrevNode = lastnode;		
        return headnode;
    }


		

    /// <summary>
    /// Links node after lastnode and advances the caller's tail reference to it.
    /// </summary>
    public static void InsertNode(FilterNode node, ref FilterNode lastnode)
    {
        //插入一个节点到链表的末尾
        lastnode.NextNode = node;
        node.PrevNode = lastnode;
        lastnode = node;
    }		
		
 
}
	





/// <summary>
/// The base type writes RawCode verbatim and encodes nothing; plain instances serve as the empty
/// head and tail of the list.
/// </summary>
internal class FilterNode
{
    public string RawCode;
    public FilterNode PrevNode;
    public FilterNode NextNode;
    public FilterElement Parent;
    public bool IsModified = false;
    
    public virtual void WriteHtmlCode(StringBuilder builder)
    {
        builder.Append(RawCode);
    }


		
    public virtual void EncodeToEntity(){}

    /// <summary>
    /// Reads a name made of letters, digits, '!', ':', '-' and '_' starting at index, so "!DOCTYPE"
    /// or "o:p" are read whole. Returns null when the first character does not qualify.
    /// </summary>
    public static string ParseNodeName(string code, int index)
    {
        int i = index;
        while(i < code.Length)
        {
            char c = code[i];
            if(!char.IsLetterOrDigit(c) && c != '!' && c != ':' && c != '-' && c != '_') break;
            i ++;
        }
        if(i > index) return code.Substring(index, i - index);
        return null;
    }


    /// <summary>
    /// Stops at the first non-whitespace character or at the end of the string.
    /// </summary>
    public static void SkipWhiteSpace(string code, ref int index)
    {
        while(index < code.Length)
        {
            if(!char.IsWhiteSpace(code[index])) return;
            index ++;
        }
    }


		
		



    /// <summary>
    /// Null becomes an empty string; FixCode repairs numeric references before
    /// HttpUtility.HtmlDecode sees them.
    /// </summary>
    public static string HtmlDecode(string code)
    {
        if(code == null) return "";
        code = FixCode(code);
        return System.Web.HttpUtility.HtmlDecode(code);
    }
		

    /// <summary>
    /// Turns &amp;apos; and &amp;#39; into apostrophes and adds a missing ';' to decimal character
    /// references. E.g. "&amp;#160abc" becomes "&amp;#160;abc", and a trailing "&amp;#65" becomes
    /// "&amp;#65;". The first insertion switches to a StringBuilder copy; after that, positions are
    /// found in the unchanged string and shifted by delta.
    /// </summary>
    private static string FixCode(string code)
    {
        int potent = code.IndexOf('&');
        if(potent == -1) return code;
        //先把&apos;和&#39;还原成单引号
        code = code.Replace("&apos;", "'");
        code = code.Replace("&#39;", "'");
        StringBuilder builder = null;
        int len = code.Length;
        while(potent != -1)
        {
            potent ++;
            if(builder == null)
            {
                if(potent + 1 < len && code[potent] == '#' && char.IsDigit(code[potent + 1]))
                {
                    potent += 2;
                    while(true)
                    {
                        if(potent >= len) return code + ";";
                        char c = code[potent];
                        if(c == ';')
                        {
                            //很多错误的代码中会把和在一起的&#nnnn;拆开，比如&#160;会变成&#160
                            //所以我们要还原这些错误编码
                            break;
                        }
                        if(!char.IsDigit(c))
                        {
                            builder = new StringBuilder(code);
                            builder.Insert(potent, ";");
                            len ++;
                            break;
                        }
                        potent ++;
                    }
                }
            }
            else
            {
                if(potent + 1 < len && builder[potent] == '#' && char.IsDigit(builder[potent + 1]))
                {
                    potent += 2;
                    while(true)
                    {
                        if(potent >= len)
                        {
                            builder.Append(";");
                            return builder.ToString();
                        }
                        char c = builder[potent];
                        if(c == ';')
                        {
                            break;
                        }
                        if(!char.IsDigit(c))
                        {
                            builder.Insert(potent, ";");
                            len ++;
                            break;
                        }
                        potent ++;
                    }
                }
            }
            if(builder != null)
            {
                // len minus the length of code is the number of ';' inserted so far, which maps
                // builder positions to positions in code and back.
                int delta = len - code.Length;
                potent = code.IndexOf('&', potent - delta);
                if(potent != -1) potent += delta;
            }
            else 
            {
                potent = code.IndexOf('&', potent);
            }
        }
        return builder == null ? code : builder.ToString();
    }


		

    /// <summary>
    /// Post-processes the HttpUtility.HtmlEncode output: any &amp;#160; becomes &amp;nbsp;, and any
    /// remaining apostrophe becomes &amp;#39;.
    /// </summary>
    public static string HtmlEncode(string code)
    {
        code = System.Web.HttpUtility.HtmlEncode(code);
        code = code.Replace("&#160;", "&nbsp;");
        return code.Replace("'", "&#39;");
    }		
}
}
