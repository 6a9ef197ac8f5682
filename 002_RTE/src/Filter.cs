/*
 * Holds two small helpers. GetItemOption carries flags that choose which item details to gather,
 * plus conversions between DateTime and milliseconds counted from 1970-01-01. FileFilter tests
 * file names by extension against a fixed list, where an empty list lets every file through.
 */
using System;
using System.IO;
using System.Collections;

namespace RTE
{
    [Serializable]
    public class GetItemOption
    {
        public bool GetSize;
        public bool GetTime;
        public bool GetDimensions;
        public bool GetThumbnails;
        
        public static GetItemOption None = new GetItemOption();

        /// <summary>
        /// The epoch is built without a kind, so ToLocalTime treats it as UTC midnight. The
        /// difference from a local time is therefore Unix-epoch milliseconds, and the overload
        /// below reverses it.
        /// </summary>
        public static double CalcTime(DateTime time)
        {
            TimeSpan sp = time - new DateTime(1970, 1, 1).ToLocalTime();
            return sp.TotalMilliseconds;
        }

        public static DateTime CalcTime(double time)
        {
            DateTime dt = new DateTime(1970, 1, 1).ToLocalTime();
            dt = dt.AddMilliseconds(time);
            return dt;
        }
    }

    public class FileFilter
    {
        public static FileFilter All;
        public static FileFilter Image;

        static FileFilter()
        {
            All = new FileFilter(null);
            Image = new FileFilter(".bmp,.jpg,.jpeg,.gif,.png".Split(','));
        }

        private string[] _exts;

        private FileFilter(string[] exts)
        {
            _exts = exts;
            if (_exts == null) _exts = new string[0];
        }

        public bool Match(string filename)
        {
            // An empty list comes from the All filter, and it matches every name.
            if (_exts.Length == 0) return true;
            string ext = Path.GetExtension(filename);

            foreach (string item in _exts)
            {
                // Path.GetExtension keeps the leading dot, so the stored entries must include it
                // too. The comparison ignores case, so "a.JPG" matches ".jpg".
                if (string.Compare(item, ext, true) == 0) return true;
            }
            return false;
        }

        public IList GetFiles(string dir)
        {
            if (_exts.Length == 0) return Directory.GetFiles(dir);
            // With one extension the directory search pattern does the filtering. The returned
            // string array serves as the IList.
            if (_exts.Length == 1) return Directory.GetFiles(dir, "*" + _exts[0]);

            ArrayList result = new ArrayList();
            foreach (string file in Directory.GetFiles(dir))
            {
                if (Match(file)) result.Add(file);
            }
            return result;
        }

        public static FileFilter GetFilter(string extensions)
        {
            // For example, "*.jpg,*.png" becomes [".jpg", ".png"]. The parts are not trimmed.
            return new FileFilter(extensions.Replace("*", "").Split(','));
        }
    }
}
