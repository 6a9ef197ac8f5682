/*
 * Validates an uploaded file against configurable rules: a size limit in KB, a file-name regular
 * expression, an allowed-extension list, an allowed MIME-type list, and a check of the file's
 * leading bytes. The property setters normalise their input once, storing lower-case comma-joined
 * lists and a compiled Regex, so the Match methods only split and compare. MatchExtension and
 * GetValidateResult both consult a static switch read from the
 * "RTE.AjaxUploader.EnableDangerFiles" app setting, which rejects listed script and executable
 * extensions and files whose first bytes match a fixed signature. ValidateFileData takes the
 * stored file from an UploaderProvider, maps its name to a MIME type through a lazily built static
 * table, and reads signature bytes through CheckFileData, turning its result codes into
 * exceptions.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.IO;
using System.Collections;

namespace RTE
{
    /// <summary>
    /// 上传文件验证选项
    /// </summary>
    [TypeConverterAttribute(typeof(ExpandableObjectConverter))]
    public class UploaderValidateOption
    {
        /// <summary>
        /// Size limit in KB, kept within -1 to 2097151 by the MaxSizeKB setter; -1 means no limit
        /// of its own, and GetMaxSizeKBWithConfig then falls back to the configured default.
        /// </summary>
        private int _maxkb = -1;
        /// <summary>
        /// Starts true, so ValidateFileData runs its byte checks by default even when no MIME types
        /// are listed.
        /// </summary>
        private bool _checkdata = true;
        /// <summary>
        /// Normalised list of allowed MIME types: lower-case, comma-joined, no empty items; empty
        /// means every type is allowed.
        /// </summary>
        private string _mimetypes = "";
        /// <summary>
        /// Pattern text as last set, after trimming; kept alongside _fregex so the getter returns
        /// what was set.
        /// </summary>
        private string _fre = "";
        /// <summary>
        /// Normalised extension list: lower-case, without dots, spaces, tabs or asterisks, joined
        /// with commas; empty means every extension is allowed.
        /// </summary>
        private string _ext = "";

        /// <summary>
        /// Returns an empty string, so a property grid that shows this expandable object displays
        /// no summary text beside it.
        /// </summary>
        public override string ToString()
        {
            return "";
        }

        /// <summary>
        /// access "web.config" appsetting to config the value
        /// <example> <add key="RTE.AjaxUploader.EnableDangerFiles" value="False"/> </example>
        /// default: False
        /// </summary>
        private static bool AppSettingsEnableDangerFiles =
            Util.AppSettings["RTE.AjaxUploader.EnableDangerFiles"] == "True";
        /// <summary>
        /// 最大文件大小，KB为单位，负数表示不限制
        /// </summary>
        [NotifyParentProperty(true)]
        [Description("Gets or sets the maximum allowed size of the file, in KB. Default is -1, indicating no maximum. ")]
       [DefaultValue(-1)]
        public int MaxSizeKB
        {
            get { return _maxkb; }
            set
            {
                // The value is clamped after storing: for example 3000000 becomes 2097151 (2 *
                // 1024 * 1024 - 1), and -5 becomes -1, while 0 is kept as given.
                _maxkb = value;
                if (_maxkb > 2097151) _maxkb = 2 * 1024 * 1024 - 1;
                if (_maxkb < -1) _maxkb = -1;
            }
        }

        /// <summary>
        /// Works out the effective limit in KB: the instance value, or a default from Util when it
        /// is -1, then capped by a global value from Util when one is configured.
        /// </summary>
        public int GetMaxSizeKBWithConfig()
        {
            int local = this._maxkb;
            if (local == -1)
            {
                // The bool result is ignored; whatever Util writes to the out parameter replaces
                // -1, so the later checks see that value.
                Util.GetDefaultMaxSizeKB(out local);
            }

            int config;
            // A configured global limit wins outright when the local value is 0 or negative, and
            // caps it otherwise; for example local 500 with global 200 gives 200, local 100 with
            // global 200 gives 100.
            if (Util.GetGlobalMaxSizeKB(out config))
            {
                if (local > 0)
                {
                    return Math.Min(local, config);
                }
                else return config;
            }
            else return local;
        }

        /// <summary>
        /// 是否启用mimetype验证，用于判定文件类型是否相符
        /// </summary>
        public bool EnableMimetypeChecking
        {
            // ValidateFileData skips its byte checks only when this is false and
            // AllowedFileMimeTypes is also empty.
            get { return _checkdata; }
            set { _checkdata = value; }
        }

        /// <summary>
        /// 允许的Mime类型，逗号分隔，默认为 ""(表示所有类型都允许)
        /// </summary>
        public string AllowedFileMimeTypes
        {
            get { return _mimetypes; }
            set
            {
                // Null or empty clears the list, which MatchMimeType treats as allowing every
                // type.
                if (Util.IsNullOrEmpty(value)) _mimetypes = "";
                else
                {
                    string[] items = value.Split(',', ';', '|');
                    StringBuilder sb = new StringBuilder();
                    foreach (string item in items)
                    {
                        // Skips the empty pieces left by leading, trailing or doubled separators,
                        // so the stored list never has an empty entry.
                        if (item.Length == 0) continue;
                        if (sb.Length != 0) sb.Append(",");
                        sb.Append(item.ToLower());
                    }
                    _mimetypes = sb.ToString();
                }
            }
        }


        /// <summary>
        /// Compiled form of AllowedFileRegExp; null means no pattern is set and MatchRegExp accepts
        /// every name.
        /// </summary>
        private Regex _fregex;

        /// <summary>
        /// Allowed File name RegExp, default empty, all file are allowed
        /// </summary>
        [NotifyParentProperty(true)]
        [Description("Gets or sets the allowed file name RegExp.")]
        [DefaultValue("")]
        public string AllowedFileRegExp
        {
            get { return _fre; }
            set
            {
                // Trimming first means a value of only spaces is treated the same as empty and
                // clears the pattern.
                if (value != null)
                {
                    value = value.Trim();
                }

                if (!Util.IsNullOrEmpty(value))
                {
                    // Building the Regex throws on an invalid pattern before _fregex or _fre is
                    // assigned, so a bad value leaves the previous pattern in force. Matching
                    // ignores case, and Singleline lets "." also match newlines.
                    _fregex = new Regex(value, RegexOptions.IgnoreCase | RegexOptions.Singleline);
                    _fregex.ToString();// 测试是否为合法正则
                }
                else
                {
                    _fregex = null;
                }
                // Stores the trimmed text, or null when null was set, so the getter can return
                // null.
                _fre = value;
            }
        }

        /// <summary>
        /// 允许的文件扩展名
        /// </summary>
        [NotifyParentProperty(true)]
        [DefaultValue("")]
        [Description("Gets or sets the allowed file extensions for uploading. For example: 'zip,rar,txt,doc,jpg,gif,mp3'. Default is empty string, indicating all file extensions. ")]
        public string AllowedFileExtensions
        {
            get { return _ext; }
            set
            {
                // Null or empty clears the list, which MatchExtension treats as allowing every
                // extension it does not reject as dangerous.
                if (Util.IsNullOrEmpty(value))
                {
                    _ext = "";
                }
                else
                {
                    // Strips every space, tab, asterisk and dot before splitting, so " *.JPG;
                    // .gif|txt" becomes "JPG;gif|txt" and is finally stored as "jpg,gif,txt".
                    value = value.Replace(" ", "").Replace("\t", "").Replace("*", "").Replace(".", "");

                    // Same separators as AllowedFileMimeTypes; empty pieces are dropped and each
                    // item is lower-cased to match the lower-cased extension MatchExtension
                    // compares.
                    string[] items = value.Split(',', ';', '|');
                    StringBuilder sb = new StringBuilder();
                    foreach (string item in items)
                    {
                        if (item.Length == 0) continue;
                        if (sb.Length != 0) sb.Append(",");
                        sb.Append(item.ToLower());
                    }
                    _ext = sb.ToString();
                }
            }
        }

        /// <summary>
        /// 检验文件是否匹配定义的正则表达式
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public bool MatchRegExp(string filename)
        {
            // With no pattern set every name passes; otherwise IsMatch finds a match anywhere in
            // the name unless the pattern is anchored with ^ and $.
            if (_fregex == null) return true;
            return this._fregex.IsMatch(filename);
        }

        /// <summary>
        /// 检验文件扩展名是否匹配，危险扩展名时抛出异常
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>

        public bool MatchExtension(string filename)
        {
            // Path.GetExtension returns the extension with its leading dot, for example ".JPG" for
            // "Photo.JPG"; a name without an extension gives an empty string and is rejected
            // below.
            string ext = Path.GetExtension(filename);
            // A file with no extension fails even when the allowed list is empty.
            if (Util.IsNullOrEmpty(ext)) return false;

            // Drops the dot and lower-cases, so "Photo.JPG" is compared as "jpg", the same form
            // the AllowedFileExtensions setter stores.
            ext = ext.Remove(0, 1).ToLower();

            // The static flag is read from the app settings once, when the class is first used,
            // and is true only for the exact text "True"; any other value, or none, keeps the
            // listed extensions blocked.
            if (!AppSettingsEnableDangerFiles)
            {
                switch (ext)
                {
                    case "exe":
                    case "asp":
                    case "aspx":
                    case "ashx":
                    case "ascx":
                    case "asmx":
                    case "php":
                        // Throws rather than returning false, and does so before the allowed list
                        // is consulted, so listing "exe" in AllowedFileExtensions does not let it
                        // through while the flag is off.
                        throw new Exception("by default, Uploader don't allow this extension '" + ext
                            + "', use appSetting <add key='RTE.AjaxUploader.EnableDangerFiles' value='True' /> to allow danger files");
                }
            }

            if (Util.IsNullOrEmpty(_ext)) return true;
            // Exact comparison with each stored item; for example with "jpg,gif" the extension
            // "jpeg" returns false.
            foreach (string extitem in _ext.Split(','))
            {
                if (ext == extitem)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Table being filled by FillMimeTypes inside the lock; it is published to mimemap only
        /// when complete.
        /// </summary>
        private static Hashtable mimemapinit = null;
        /// <summary>
        /// Extension-to-MIME-type table used by GetMimeType; null until the first lookup builds it,
        /// and shared by all instances.
        /// </summary>
        private static Hashtable mimemap = null;
        /// <summary>
        /// Lock object that makes the table build run once even when several threads ask at the
        /// same time.
        /// </summary>
        private static object mimelock = new object();
        /// <summary>
        /// 检验文件Mimetype是否匹配
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="filetype"></param>
        /// <returns>true: 允许 false: 不允许</returns>
        public bool MatchMimeType(string filename, string filetype)
        {
            if (Util.IsNullOrEmpty(_mimetypes)) return true;
            if (_mimetypes == "*/*") return true;

            // When no type is supplied the type is taken from the file name's extension; an
            // extension the table does not know lets the file through.
            if (Util.IsNullOrEmpty(filetype))
            {
                filetype = GetMimeType(filename);
                if (Util.IsNullOrEmpty(filetype)) return true;
            }

            foreach (string mimeitem in _mimetypes.Split(','))
            {
                if (mimeitem.EndsWith("/*"))
                {
                    if (filetype.StartsWith(mimeitem.TrimEnd('*'))) return true;
                }
                else
                {
                    if (filetype == mimeitem) return true;
                }
            }

            return false;
        }
        /// <summary>
        /// 校验文件内容是否和扩展名匹配，不匹配时抛出异常
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="fileguid"></param>
        public void ValidateFileData(UploaderProvider provider, Guid fileguid)
        {
            // Skips byte checks only when both no MIME types are listed and mimetype checking is
            // off; either setting on its own is enough to run them.
            if (Util.IsNullOrEmpty(this.AllowedFileMimeTypes) && !this.EnableMimetypeChecking) return;

            string filename;
            int filesize;
            bool isfinish;
            // The provider reports the stored name, size and completion state; only the name is
            // used here, and a missing file raises an exception.
            if (!provider.GetInfo(fileguid, out filename, out filesize, out isfinish))
            {
                throw new Exception("file not exists");
            }

            // The type comes from the stored file name's extension, not from a type sent with the
            // upload; an unknown extension gives null, which matches no case in GetValidateResult.
            string filetype = GetMimeType(filename);
            string code = GetValidateResult(provider, fileguid, filetype);
            // Null from GetValidateResult means the file passed; each other code becomes an
            // exception, with "len" and "byte" giving the corrupt-or-wrong-extension message and
            // any other code the type-specific one.
            if (code == null) return;

            if (code == "len") throw new Exception("The file is corrupt or has an incorrect extension! ");
            if (code == "byte") throw new Exception("The file is corrupt or has an incorrect extension. ");
            throw new Exception("Invalid data for " + filetype);
        }
        /// <summary>
        /// 验证文件完整性规则
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        private string GetValidateResult(UploaderProvider provider, Guid fileguid, string mimetype)
        {
            // Unless dangerous files are enabled, every file is first checked for the signature
            // below at offset zero, whatever its type; a match gives "invalid" at once, while a
            // mismatch or too short a file continues to the type checks.
            if (!AppSettingsEnableDangerFiles)
            {
                // all file check, if it's a EXE file
                if (CheckFileData(provider, fileguid, 0, ParseHEX("4D5A")) == null)
                {
                    return "invalid";
                }
            }

            // Each case compares bytes at a fixed offset with a known signature. A null result
            // means pass, "len" means the file was too short, "byte" means a mismatch, and
            // "invalid" means none of several signatures matched. Types with no case pass.
            switch (mimetype)
            {
                case "application/java":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("cafebabe"));

                case "application/msword":
                    {
                        // Two signatures are accepted here, tried in order; the first that matches
                        // ends the check with null.
                        string error = CheckFileData(provider, fileguid, 0, ParseHEX("31be0000"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseASCII("PK"));
                        if (error == null) return null;
                    }
                    break;
                case "application/pdf":
                    return CheckFileData(provider, fileguid, 0, ParseASCII("%PDF-"));

                // Alternative signatures are tried in order and the first match passes; only when
                // all three fail is "invalid" returned instead of the last mismatch code.
                case "application/postscript":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseASCII("%!"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseASCII("\x04%!"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseHEX("C5D0D3C6"));
                        if (error == null) return null;
                        return "invalid";
                    }
                case "application/vnd.mif":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("3c4d494646696c6520"));

                case "application/x-bzip2":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("425a683931"));

                case "application/x-chess-pgn":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("5b4576656e742022"));

                case "application/x-cpio":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("3037303730"));

                case "application/x-dosexec":
                    return CheckFileData(provider, fileguid, 0, ParseASCII("MZ"));

                case "application/x-dvi":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseHEX("02f7"));
                        if (error == null) return null;
                        // The second signature is compared at byte 14, so CheckFileData seeks past
                        // the first 14 bytes before reading.
                        error = CheckFileData(provider, fileguid, 14, ParseHEX("1b20546558206f757470757420"));
                        if (error == null) return null;
                        return "invalid";
                    }
                case "application/x-hdf":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("0e031301"));

                case "application/x-ogg":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("4f67675300020000000000000000"));

                case "application/x-rar-compressed":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("526172211a"));

                case "application/x-rpm":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("edabeedb"));

                // Either of the two three-letter headers is accepted; if both fail, the code from
                // the second check is returned, so the caller sees "len" or "byte" rather than
                // "invalid".
                case "application/x-shockwave-flash":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseASCII("FWS"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseASCII("CWS"));
                        if (error == null) return null;
                        return error;
                    }
                case "application/x-stuffit":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseASCII("SIT!"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 14, ParseASCII("StuffIt (c)1997-"));
                        if (error == null) return null;
                        return "invalid";
                    }
                // This signature sits at byte 257, so a file shorter than 262 bytes fails with
                // "len".
                case "application/x-tar":
                    return CheckFileData(provider, fileguid, 257, ParseASCII("ustar"));

                case "application/zip":
                    return CheckFileData(provider, fileguid, 0, ParseASCII("PK"));

                case "audio/basic":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("2e736e64000000"));

                case "audio/midi":
                    return CheckFileData(provider, fileguid, 0, ParseASCII("MThd"));

                // Either header is accepted; the second check needs only one matching byte at the
                // start of the file.
                case "audio/mpeg":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseASCII("ID3"));
                        if (error == null) return error;
                        error = CheckFileData(provider, fileguid, 0, ParseHEX("FF"));
                        if (error == null) return null;
                        return error;
                    }
                case "audio/x-aiff":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("464f524d00"));

                case "audio/x-mpegurl":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("234558544d33550d0a"));

                case "audio/x-pn-realaudio":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("2e524d460000001200"));

                case "audio/x-realaudio":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("2e524d460000001200"));

                case "audio/x-wav":
                    return CheckFileData(provider, fileguid, 0, ParseASCII("RIFF"));

                case "image/bmp":
                    return CheckFileData(provider, fileguid, 0, ParseASCII("BM"));

                // Shared fallback reached by goto from the PNG, JPEG and GIF cases: any of the
                // three image signatures passes, so an image saved with another of these
                // extensions still passes. If none matches, "byte" is returned.
                case "image/any":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseHEX("89504e470d0a1a"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseHEX("ffd8ff"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseASCII("GIF8"));
                        if (error == null) return null;
                        return "byte";
                    }

                // The type's own signature is tried first; on a mismatch control moves to
                // "image/any", which checks all three image signatures.
                case "image/png":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseHEX("89504e470d0a1a"));
                        if (error == null) return null;
                    }
                    goto case "image/any";

                case "image/jpeg":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseHEX("ffd8ff"));
                        if (error == null) return null;
                    }
                    goto case "image/any";

                case "image/gif":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseASCII("GIF8"));
                        if (error == null) return null;
                    }
                    goto case "image/any";

                case "image/photoshop":
                    return CheckFileData(provider, fileguid, 0, ParseASCII("8BPS"));

                // Both byte orders are accepted at offset zero; if neither matches the result is
                // "invalid".
                case "image/tiff":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseHEX("4d4d002a"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseHEX("49492a00"));
                        if (error == null) return null;
                        return "invalid";
                    }
                case "image/xcf":
                    return CheckFileData(provider, fileguid, 0, ParseASCII("gimp xcf "));

                case "image/x-portable-bitmap":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseHEX("50340a"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseASCII("P1"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseASCII("P4"));
                        if (error == null) return null;
                        return "invalid";
                    }
                case "image/x-portable-graymap":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseHEX("50350a"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseASCII("P2"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseASCII("P5"));
                        if (error == null) return null;
                        return "invalid";
                    }
                case "image/x-portable-pixmap":
                    {
                        string error = CheckFileData(provider, fileguid, 0, ParseASCII("P3"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseASCII("P6"));
                        if (error == null) return null;
                        return "invalid";
                    }
                case "image/x-rgb":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("01da01010003"));

                case "image/x-xwindowdump":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("000000"));

                // These message types are let through without reading the file.
                case "message/news":
                case "message/rfc822":
                    return null;
                // The four-letter marker is compared at byte 4, so the first four bytes of the
                // file are not examined.
                case "video/mp4":
                    return CheckFileData(provider, fileguid, 4, ParseASCII("ftyp"));
                case "video/x-flv":
                    return CheckFileData(provider, fileguid, 0, ParseASCII("FLV"));
                case "video/x-ms-wmv":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("3026B275"));
                case "video/mpeg":
                    return CheckFileData(provider, fileguid, 0, ParseHEX("000001"));
                // Five alternatives are tried in order: a marker at byte 4, then four different
                // headers at offset zero; the first match passes and if all fail the result is
                // "invalid".
                case "video/quicktime":
                    {
                        string error = CheckFileData(provider, fileguid, 4, ParseASCII("ftyp"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseHEX("00000F"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseHEX("000077"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseHEX("6D6F6F76"));
                        if (error == null) return null;
                        error = CheckFileData(provider, fileguid, 0, ParseHEX("6D646174"));
                        if (error == null) return null;
                        return "invalid";
                    }
            }
            // Types without a case, including null, pass without further byte checks, apart from
            // the check at the top of the method.
            return null;
        }

        #region 提供文件内容处理的辅助方法

        /// <summary>
        /// Converts one hex digit to its value: 'a' to 'f' give 10 to 15, 'A' to 'F' give 10 to 15,
        /// and digits give 0 to 9; the comparisons rely on lower-case letters sorting above
        /// upper-case ones, which sort above digits.
        /// </summary>
        private int HexToInt(char h)
        {
            if (h >= 'a') return (h - 'a') + 10;
            else if (h >= 'A') return (h - 'A') + 10;
            else return h - '0';
        }

        /// <summary>
        /// Turns a hex string into bytes, two characters per byte, high digit first; for example
        /// "1f" gives 1 * 16 + 15 = 31.
        /// </summary>
        private byte[] ParseHEX(string str)
        {
            // Integer division drops a trailing odd character, so "abc" yields a single byte.
            int len = str.Length / 2;
            byte[] data = new byte[len];
            for (int i = 0; i < len; i++)
            {
                char c1 = str[i * 2];
                char c2 = str[i * 2 + 1];
                data[i] = (byte)(this.HexToInt(c1) * 16 + this.HexToInt(c2));
            }
            return data;
        }

        /// <summary>
        /// Encodes each character as one ASCII byte; characters outside ASCII are replaced by '?'
        /// under Encoding.ASCII.
        /// </summary>
        private byte[] ParseASCII(string str)
        {
            return Encoding.ASCII.GetBytes(str);
        }

        /// <summary>
        /// Compares data.Length bytes at the given offset of the stored file with data. Returns
        /// null on a full match, "len" when fewer bytes were read, and "byte" on the first
        /// difference.
        /// </summary>
        private string CheckFileData(UploaderProvider provider, Guid fileguid,
            int offset, byte[] data)
        {
            int count;
            // The buffer is exactly as long as the signature, so only that many bytes are read
            // from the file.
            byte[] buff = new byte[data.Length];
            // Each call opens its own stream from the provider and disposes it before comparing,
            // so the multi-signature cases in GetValidateResult open the file once per attempt.
            using (Stream s = provider.OpenStream(fileguid))
            {
                // A positive offset needs a stream that supports Seek; offset zero reads from
                // where the fresh stream starts.
                if (offset > 0) s.Seek(offset, SeekOrigin.Begin);
                count = s.Read(buff, 0, buff.Length);
            }

            // A short read, such as a 3-byte file checked against a 5-byte signature, gives "len"
            // before any byte comparison.
            if (count != buff.Length) return "len";

            for (int i = 0; i < buff.Length; i++)
            {
                if (buff[i] != data[i]) return "byte";
            }
            return null;
        }


        #endregion

        #region 文件MimeType识别

        private static void amm(string ext, string type)
        {
            // Indexer assignment, so adding an extension a second time replaces the earlier type
            // instead of throwing; it writes to mimemapinit and runs only while the table is built
            // under the lock.
            mimemapinit[ext] = type;
        }

        /// <summary>
        /// Fills the table with extensions as keys, written lower-case and without a dot, the same
        /// form GetMimeType looks up.
        /// </summary>
        private static void FillMimeTypes()
        {
            amm("rar", "application/x-rar-compressed");
            amm("flv", "video/x-flv");
            amm("ai", "application/postscript");
            amm("aif", "audio/x-aiff");
            amm("aifc", "audio/x-aiff");
            amm("aiff", "audio/x-aiff");
            amm("asc", "text/plain");
            amm("atom", "application/atom+xml");
            amm("au", "audio/basic");
            amm("avi", "video/x-msvideo");
            amm("bcpio", "application/x-bcpio");
            amm("bin", "application/octet-stream");
            amm("bmp", "image/bmp");
            amm("cdf", "application/x-netcdf");
            amm("cgm", "image/cgm");
            amm("class", "application/octet-stream");
            amm("cpio", "application/x-cpio");
            amm("cpt", "application/mac-compactpro");
            amm("csh", "application/x-csh");
            amm("css", "text/css");
            amm("dcr", "application/x-director");
            amm("dif", "video/x-dv");
            amm("dir", "application/x-director");
            amm("djv", "image/vnd.djvu");
            amm("djvu", "image/vnd.djvu");
            amm("dll", "application/octet-stream");
            amm("dmg", "application/octet-stream");
            amm("dms", "application/octet-stream");
            amm("doc", "application/msword");
            amm("dtd", "application/xml-dtd");
            amm("dv", "video/x-dv");
            amm("dvi", "application/x-dvi");
            amm("dxr", "application/x-director");
            amm("eps", "application/postscript");
            amm("etx", "text/x-setext");
            amm("exe", "application/octet-stream");
            amm("ez", "application/andrew-inset");
            amm("gif", "image/gif");
            amm("gram", "application/srgs");
            amm("grxml", "application/srgs+xml");
            amm("gtar", "application/x-gtar");
            amm("hdf", "application/x-hdf");
            amm("hqx", "application/mac-binhex40");
            amm("htm", "text/html");
            amm("html", "text/html");
            amm("ice", "x-conference/x-cooltalk");
            amm("ico", "image/x-icon");
            amm("ics", "text/calendar");
            amm("ief", "image/ief");
            amm("ifb", "text/calendar");
            amm("iges", "model/iges");
            amm("igs", "model/iges");
            amm("jnlp", "application/x-java-jnlp-file");
            amm("jp2", "image/jp2");
            amm("jpe", "image/jpeg");
            amm("jpeg", "image/jpeg");
            amm("jpg", "image/jpeg");
            amm("js", "application/x-javascript");
            amm("kar", "audio/midi");
            amm("latex", "application/x-latex");
            amm("lha", "application/octet-stream");
            amm("lzh", "application/octet-stream");
            amm("m3u", "audio/x-mpegurl");
            amm("m4a", "audio/mp4a-latm");
            amm("m4b", "audio/mp4a-latm");
            amm("m4p", "audio/mp4a-latm");
            amm("m4u", "video/vnd.mpegurl");
            amm("m4v", "video/x-m4v");
            amm("mac", "image/x-macpaint");
            amm("man", "application/x-troff-man");
            amm("mathml", "application/mathml+xml");
            amm("me", "application/x-troff-me");
            amm("mesh", "model/mesh");
            amm("mid", "audio/midi");
            amm("midi", "audio/midi");
            amm("mif", "application/vnd.mif");
            amm("mov", "video/quicktime");
            amm("movie", "video/x-sgi-movie");
            amm("mp2", "audio/mpeg");
            amm("mp3", "audio/mpeg");
            amm("mp4", "video/mp4");
            amm("mpe", "video/mpeg");
            amm("mpeg", "video/mpeg");
            amm("mpg", "video/mpeg");
            amm("mpga", "audio/mpeg");
            amm("ms", "application/x-troff-ms");
            amm("msh", "model/mesh");
            amm("mxu", "video/vnd.mpegurl");
            amm("nc", "application/x-netcdf");
            amm("oda", "application/oda");
            amm("ogg", "application/ogg");
            amm("pbm", "image/x-portable-bitmap");
            amm("pct", "image/pict");
            amm("pdb", "chemical/x-pdb");
            amm("pdf", "application/pdf");
            amm("pgm", "image/x-portable-graymap");
            amm("pgn", "application/x-chess-pgn");
            amm("pic", "image/pict");
            amm("pict", "image/pict");
            amm("png", "image/png");
            amm("pnm", "image/x-portable-anymap");
            amm("pnt", "image/x-macpaint");
            amm("pntg", "image/x-macpaint");
            amm("ppm", "image/x-portable-pixmap");
            amm("ppt", "application/vnd.ms-powerpoint");
            amm("ps", "application/postscript");
            amm("qt", "video/quicktime");
            amm("qti", "image/x-quicktime");
            amm("qtif", "image/x-quicktime");
            amm("ra", "audio/x-pn-realaudio");
            amm("ram", "audio/x-pn-realaudio");
            amm("ras", "image/x-cmu-raster");
            amm("rdf", "application/rdf+xml");
            amm("rgb", "image/x-rgb");
            amm("rm", "application/vnd.rn-realmedia");
            amm("roff", "application/x-troff");
            amm("rtf", "text/rtf");
            amm("rtx", "text/richtext");
            amm("sgm", "text/sgml");
            amm("sgml", "text/sgml");
            amm("sh", "application/x-sh");
            amm("shar", "application/x-shar");
            amm("silo", "model/mesh");
            amm("sit", "application/x-stuffit");
            amm("skd", "application/x-koan");
            amm("skm", "application/x-koan");
            amm("skp", "application/x-koan");
            amm("skt", "application/x-koan");
            amm("smi", "application/smil");
            amm("smil", "application/smil");
            amm("snd", "audio/basic");
            amm("so", "application/octet-stream");
            amm("spl", "application/x-futuresplash");
            amm("src", "application/x-wais-source");
            amm("sv4cpio", "application/x-sv4cpio");
            amm("sv4crc", "application/x-sv4crc");
            amm("svg", "image/svg+xml");
            amm("swf", "application/x-shockwave-flash");
            amm("t", "application/x-troff");
            amm("tar", "application/x-tar");
            amm("tcl", "application/x-tcl");
            amm("tex", "application/x-tex");
            amm("texi", "application/x-texinfo");
            amm("texinfo", "application/x-texinfo");
            amm("tif", "image/tiff");
            amm("tiff", "image/tiff");
            amm("tr", "application/x-troff");
            amm("tsv", "text/tab-separated-values");
            amm("txt", "text/plain");
            amm("ustar", "application/x-ustar");
            amm("vcd", "application/x-cdlink");
            amm("vrml", "model/vrml");
            amm("vxml", "application/voicexml+xml");
            amm("wav", "audio/x-wav");
            amm("wbmp", "image/vnd.wap.wbmp");
            amm("wbmxl", "application/vnd.wap.wbxml");
            amm("wml", "text/vnd.wap.wml");
            amm("wmlc", "application/vnd.wap.wmlc");
            amm("wmls", "text/vnd.wap.wmlscript");
            amm("wmlsc", "application/vnd.wap.wmlscriptc");
            amm("wrl", "model/vrml");
            amm("xbm", "image/x-xbitmap");
            amm("xht", "application/xhtml+xml");
            amm("xhtml", "application/xhtml+xml");
            amm("xls", "application/vnd.ms-excel");
            amm("xml", "application/xml");
            amm("xpm", "image/x-xpixmap");
            amm("xsl", "application/xml");
            amm("xslt", "application/xslt+xml");
            amm("xul", "application/vnd.mozilla.xul+xml");
            amm("xwd", "image/x-xwindowdump");
            amm("xyz", "chemical/x-xyz");
            amm("zip", "application/zip");
            amm("323", "text/h323");
            amm("act", "text/xml");
            amm("actproj", "text/plain");
            amm("addin", "text/xml");
            amm("application", "application/x-ms-application");
            amm("asax", "application/xml");
            amm("ascx", "application/xml");
            amm("asf", "video/x-ms-asf");
            amm("ashx", "application/xml");
            amm("asmx", "application/xml");
            amm("aspx", "application/xml");
            amm("asx", "video/x-ms-asf");
            amm("cat", "application/vnd.ms-pki.seccat");
            amm("cd", "text/plain");
            amm("cer", "application/x-x509-ca-cert");
            amm("config", "application/xml");
            amm("crl", "application/pkix-crl");
            amm("crt", "application/x-x509-ca-cert");
            amm("cs", "text/plain");
            amm("csdproj", "text/plain");
            amm("csproj", "text/plain");
            amm("datasource", "application/xml");
            amm("dbs", "text/plain");
            amm("der", "application/x-x509-ca-cert");
            amm("dib", "image/bmp");
            amm("eml", "message/rfc822");
            amm("eta", "application/earthviewer");
            amm("etp", "text/plain");
            amm("ext", "text/plain");
            amm("fif", "application/fractals");
            amm("fky", "text/plain");
            amm("gz", "application/x-gzip");
            amm("hta", "application/hta");
            amm("htc", "text/x-component");
            amm("htt", "text/webviewhtml");
            amm("hxa", "application/xml");
            amm("hxc", "application/xml");
            amm("hxd", "application/octet-stream");
            amm("hxe", "application/xml");
            amm("hxf", "application/xml");
            amm("hxh", "application/octet-stream");
            amm("hxi", "application/octet-stream");
            amm("hxk", "application/xml");
            amm("hxq", "application/octet-stream");
            amm("hxr", "application/octet-stream");
            amm("hxs", "application/octet-stream");
            amm("hxt", "application/xml");
            amm("hxv", "application/xml");
            amm("hxw", "application/octet-stream");
            amm("iii", "application/x-iphone");
            amm("ins", "application/x-internet-signup");
            amm("isp", "application/x-internet-signup");
            amm("jfif", "image/jpeg");
            amm("kci", "text/plain");
            amm("kml", "application/vnd.google-earth.kml+xml");
            amm("kmz", "application/vnd.google-earth.kmz");
            amm("lgn", "text/plain");
            amm("m1v", "video/mpeg");
            amm("master", "application/xml");
            amm("mfp", "application/x-shockwave-flash");
            amm("mht", "message/rfc822");
            amm("mhtml", "message/rfc822");
            amm("mp2v", "video/mpeg");
            amm("mpa", "video/mpeg");
            amm("mpv2", "video/mpeg");
            amm("nmw", "application/nmwb");
            amm("nws", "message/rfc822");
            amm("p10", "application/pkcs10");
            amm("p12", "application/x-pkcs12");
            amm("p7b", "application/x-pkcs7-certificates");
            amm("p7c", "application/pkcs7-mime");
            amm("p7m", "application/pkcs7-mime");
            amm("p7r", "application/x-pkcs7-certreqresp");
            amm("p7s", "application/pkcs7-signature");
            amm("pfx", "application/x-pkcs12");
            amm("pko", "application/vnd.ms-pki.pko");
            amm("prc", "text/plain");
            amm("prf", "application/pics-rules");
            amm("rat", "application/rat-file");
            amm("rc", "text/plain");
            amm("rc2", "text/plain");
            amm("rct", "text/plain");
            amm("rdlc", "application/xml");
            amm("resx", "application/xml");
            amm("rmi", "audio/mid");
            amm("rms", "application/vnd.rn-realmedia-secure");
            amm("rmvb", "application/vnd.rn-realmedia-vbr");
            amm("rp", "image/vnd.rn-realpix");
            amm("rpm", "audio/x-pn-realaudio-plugin");
            amm("rt", "text/vnd.rn-realtext");
            amm("rul", "text/plain");
            amm("rv", "video/vnd.rn-realvideo");
            amm("sct", "text/scriptlet");
            amm("settings", "application/xml");
            amm("sitemap", "application/xml");
            amm("skin", "application/xml");
            amm("sln", "text/plain");
            amm("snippet", "application/xml");
            amm("sol", "text/plain");
            amm("sor", "text/plain");
            amm("spc", "application/x-pkcs7-certificates");
            amm("sql", "text/plain");
            amm("sst", "application/vnd.ms-pki.certstore");
            amm("stl", "application/vnd.ms-pki.stl");
            amm("tab", "text/plain");
            amm("tdl", "text/xml");
            amm("tgz", "application/x-compressed");
            amm("torrent", "application/x-bittorrent");
            amm("trg", "text/plain");
            amm("udf", "text/plain");
            amm("udt", "text/plain");
            amm("uls", "text/iuls");
            amm("user", "text/plain");
            amm("usr", "text/plain");
            amm("vb", "text/plain");
            amm("vbdproj", "text/plain");
            amm("vbproj", "text/plain");
            amm("vcf", "text/x-vcard");
            amm("vddproj", "text/plain");
            amm("vdp", "text/plain");
            amm("vdproj", "text/plain");
            amm("viw", "text/plain");
            amm("vscontent", "application/xml");
            amm("vsi", "application/ms-vsi");
            amm("vspolicy", "application/xml");
            amm("vspolicydef", "application/xml");
            amm("vspscc", "text/plain");
            amm("vsscc", "text/plain");
            amm("vssettings", "text/xml");
            amm("vssscc", "text/plain");
            amm("vstemplate", "text/xml");
            amm("wax", "audio/x-ms-wax");
            amm("wm", "video/x-ms-wm");
            amm("wma", "audio/x-ms-wma");
            amm("wmd", "application/x-ms-wmd");
            amm("wmv", "video/x-ms-wmv");
            amm("wmx", "video/x-ms-wmx");
            amm("wmz", "application/x-ms-wmz");
            amm("wpl", "application/vnd.ms-wpl");
            amm("wsc", "text/scriptlet");
            amm("wsdl", "application/xml");
            amm("wvx", "video/x-ms-wvx");
            amm("xdr", "application/xml");
            amm("xhash", "application/x-BaiduHashFile");
            amm("xmta", "application/xml");
            amm("xsc", "application/xml");
            amm("xsd", "application/xml");
            amm("xss", "application/xml");
            amm("z", "application/x-compress");
        }



        /// <summary>
        /// Looks up a MIME type by the file name's extension; returns null when the name has no
        /// extension or the extension is not in the table.
        /// </summary>
        private static string GetMimeType(string filename)
        {
            // First check without the lock so later calls skip locking once the table exists.
            if (mimemap == null)
            {
                lock (mimelock)
                {
                    // Checked again inside the lock, so a thread that waited while another built
                    // the table does not build it a second time.
                    if (mimemap == null)
                    {
                        mimemapinit = new Hashtable();
                        FillMimeTypes();

                        // The table is assigned to mimemap only after it is completely filled, so
                        // the outer null check never lets a caller use a half-filled table.
                        mimemap = mimemapinit;
                    }
                }
            }

            string ext = Path.GetExtension(filename);
            // Path.GetExtension gives null only for a null name; a name without an extension gives
            // an empty string, which is not a key in the table.
            if (ext == null) return null;
            // Stripping the dot and lower-casing turns "Report.PDF" into "pdf", matching the form
            // of the keys.
            ext = ext.TrimStart('.').ToLower();
            // The Hashtable returns null for a missing key, so an unknown extension yields null
            // rather than throwing.
            return (string)mimemap[ext];
        }
        #endregion
    }
}
