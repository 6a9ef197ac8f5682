/*
 * Cleans Word markup by running RTEFilter with this class's three callbacks. Script code and
 * complete-document editing are switched off. The callbacks return false for tag names starting
 * with v: or o: or equal to lang, for class attributes, and for style properties starting with
 * mso- or -ms- or whose value is exactly 0pt.
 */
using System;

namespace RTE
{
	internal class WordFilter
	{
		public static string CleanWord(string code)
		{
			// Null or empty input is returned without building a filter.
			if (Util.IsNullOrEmpty(code))
				return code; //null or empty, public function

			WordFilter filter = new WordFilter();

			RTEFilter rte = new RTEFilter();

			rte.CheckTag = new CheckTagFunction(filter.CheckTagFunction);
			rte.CheckAttr = new CheckAttrFunction(filter.CheckAttrFunction);
			rte.CheckStyle = new CheckStyleFunction(filter.CheckStyleFunction);

			rte.AllowScriptCode = false;
			rte.EditCompleteDocument = false;

			return rte.Apply(code);
		}

        internal bool CheckTagFunction(string namelower)
		{
			if (namelower.StartsWith("v:"))
				return false;

			if (namelower.StartsWith("o:"))
				return false;

			if (namelower == "lang")
				// <w:lang></w:lang>
				// <w:lang>xx</w:lang>
				// 这两种形式下w:lang表示的意义不同, 第一种是系统支持的语言
				// 第二种指定了文本内容的语言
				return false;

			return true;
		}

		internal bool CheckAttrFunction(string nodelower, string attrlower, string value)
		{
			if (attrlower == "class")
				return false;

			return true;
		}

		internal bool CheckStyleFunction(string nodelower, string attrlower, string value)
		{
			if (attrlower.StartsWith("mso-"))
				return false;

			if (attrlower.StartsWith("-ms-"))
				return false;

			// Only the exact text "0pt" matches; "0" or "0px" pass.
			if (value == "0pt")
				return false;

			return true;
		}
	}
}
