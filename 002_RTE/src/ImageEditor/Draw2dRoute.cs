/*
 * Builds one image layer per request from the action named in a Draw2dParams and writes it as a
 * PNG into a temporary folder. CreateFragmentImage dispatches on ActionName. Drawing actions start
 * a new Draw2d canvas of the requested size. Editing actions reload the layer's saved PNG,
 * transform it and save it back under the same name. Layer files are named guid.layer.png, with
 * layer id "base" mapped to "0", and every read or write resolves the folder the same way: an
 * empty path falls back to ~/ImageEditorTemp, a path containing a colon is used as is, and
 * anything else goes through Server.MapPath.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using System.Net;
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

using System.IO;

namespace RTE.ImageEditor
{
    /// <summary>
    /// Holds no fields; each call works only from its Draw2dParams and the current HttpContext.
    /// </summary>
    public class Draw2dRoute
    {
        public Draw2dRoute()
        {

        }

        /// <summary>
        /// Picks a branch by exact, case-sensitive match on ActionName. An unmatched name falls
        /// through and returns null, as does an edit action whose layer file is missing.
        /// </summary>
        public System.Drawing.Image CreateFragmentImage(Draw2dParams q)
        {
            Bitmap img = null;

            // Only the "new" and "img" branches use this instance, handing it the downloaded image
            // through SetImage; every other branch replaces it with its own canvas.
            Draw2d i = new Draw2d();

            if( q.ActionName=="new" )
            {
                //Return Remote Image
                if( q.ImgUrl!=null && q.ImgUrl!="" ) img = GetRemoteResource(q.ImgUrl);
                // A missing or rejected URL, or a download that fails to decode, leaves img null,
                // so the blank-canvas path below is taken.
                if(img!=null)
                {
                    // A zero size on one axis passes the source image's own value for that axis,
                    // e.g. SW=200, SH=0 on a 640x480 image asks ResizeTo for 200x480. When both
                    // are zero, or either is negative, no branch matches and the downloaded image
                    // keeps its size.
                    if( q.SW>0 && q.SH>0)
                    {
                        i.SetImage(img);
                        i.ResizeTo( q.SW, q.SH );
                        img = i.Image;
                    }

                    else if( q.SW>0 && q.SH==0) 
                    {
                        i.SetImage(img);
                        i.ResizeTo( q.SW, img.Height );
                        img = i.Image;
                    }

                    else if( q.SW==0 && q.SH>0) 
                    {
                        i.SetImage(img);
                        i.ResizeTo( img.Width, q.SH );
                        img = i.Image;
                    }
                }

                else
                {
                    //Return Transparent Image
                    i = new Draw2d(q.SW, q.SH);
                    // Only a non-empty Color string paints the canvas; it is parsed by
                    // TranslateRgba, so "255_0_0" gives opaque red over the whole q.SW by q.SH
                    // area.
                    if( q.Color!=null && q.Color != "")
                    {
                        Color cc = TranslateRgba( q.Color);
                        i.DrawRectangle(0, 0, q.SW, q.SH, 0, Color.Transparent, cc);
                    }
                    img = i.Image;
                }

                // The file for this layer is replaced, so later edit actions such as rotate or
                // crop reload this result.
                SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId );
            }

            else if( q.ActionName=="img" )
            {
                //Return Remote Image
                img = GetRemoteResource(q.ImgUrl);
                // Unlike "new", a null or empty ImgUrl still reaches GetRemoteResource, where
                // MakeCorrectPath yields an empty string that fails absolute Uri parsing, so img
                // is null. Resize rules match the "new" branch; only the fallback differs, leaving
                // an unfilled q.SW by q.SH canvas.
                if(img!=null)
                {
                    if( q.SW>0 && q.SH>0)
                    {
                        i.SetImage(img);
                        i.ResizeTo( q.SW, q.SH );
                        img = i.Image;
                    }

                    else if( q.SW>0 && q.SH==0) 
                    {
                        i.SetImage(img);
                        i.ResizeTo( q.SW, img.Height );
                        img = i.Image;
                    }

                    else if( q.SW==0 && q.SH>0) 
                    {
                        i.SetImage(img);
                        i.ResizeTo( img.Width, q.SH );
                        img = i.Image;
                    }
                }

                else
                {
                    //Return Empty Image
                    i = new Draw2d(q.SW, q.SH);
                    img = i.Image;
                }

                SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId );
            }

            else if( q.ActionName=="line" )
            {
                // The start and end points are used as given, in the coordinates of a q.SW by q.SH
                // canvas; the colour defaults to black.
                i = new Draw2d(q.SW, q.SH);
                Point spt = new Point(q.SX, q.SY);
                Point tpt = new Point(q.TX, q.TY);
                Color cc = Color.Black;
                if(q.Color!=null && q.Color != "") cc = TranslateRgba( q.Color);
                i.DrawLine( spt, tpt, q.LineWidth, cc );
                img = i.Image;
                SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId );
            }

            else if( q.ActionName=="fillrect" )
            {
                i = new Draw2d(q.SW, q.SH);
                Color cc = Color.Black;
                if(q.Color!=null && q.Color != "") cc = TranslateRgba( q.Color);
                // The rectangle starts at the origin and has the canvas size, so the whole canvas
                // is covered with one colour.
                i.DrawRectangle(new Rectangle(0, 0, q.SW, q.SH), 0, cc, cc);
                img = i.Image;
                SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId );
            }

            else if( q.ActionName=="rect" )
            {
                // The canvas grows by LineWidth and the rectangle is offset by half of it, leaving
                // room for a stroke of that width on both sides of the edge. E.g. SW=100, SH=50,
                // LineWidth=4 gives a 104x54 canvas with the rectangle at (2,2); integer division
                // makes LineWidth=3 offset by 1.
                i = new Draw2d(q.SW + q.LineWidth, q.SH + q.LineWidth); 
                Color cc = Color.Black;
                if(q.Color!=null && q.Color != "") cc = TranslateRgba( q.Color);
                i.DrawRectangle(new Rectangle(q.LineWidth / 2, q.LineWidth / 2, q.SW, q.SH), q.LineWidth, cc, Color.Transparent);
                img = i.Image;
                SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId );
            }

            else if( q.ActionName=="fillelli" )
            {
                i = new Draw2d(q.SW, q.SH);
                Color cc = Color.Black;
                if(q.Color!=null && q.Color != "") cc = TranslateRgba( q.Color);
                // The bounds are one pixel smaller than the canvas, so the ellipse spans x from 0
                // to SW-1 and y from 0 to SH-1.
                i.DrawEllipse(new Rectangle(0, 0, q.SW-1, q.SH-1), 0, cc, cc);
                img = i.Image;
                SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId );
            }

            else if( q.ActionName=="elli" )
            {
                // Uses the same padding as rect (canvas enlarged by LineWidth, bounds offset by
                // LineWidth/2) together with the one-pixel reduction used by fillelli.
                i = new Draw2d(q.SW + q.LineWidth, q.SH + q.LineWidth);
                Color cc = Color.Black;
                if(q.Color!=null && q.Color != "") cc = TranslateRgba( q.Color);
                i.DrawEllipse(new Rectangle(q.LineWidth / 2, q.LineWidth / 2, q.SW-1, q.SH-1), q.LineWidth, cc, Color.Transparent);
                img = i.Image;
                SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId );
            }

            else if( q.ActionName=="text" )
            {
                i = new Draw2d(q.SW, q.SH);
                Color cc = Color.Black;
                if(q.Color!=null && q.Color != "") cc = TranslateRgba( q.Color);
                FontStyle fs = FontStyle.Regular;
                //q.ImgUrl: FontFamily;FontSize;FontStyle
                String[] ss = q.ImgUrl.Split(';');
                // ImgUrl carries the font here, e.g. "Times-New-Roman;14;bold". Hyphens in the
                // family name become spaces, the size must parse as an integer, and only the exact
                // word "bold" changes the style.
                if(ss[2]!=null && ss[2]=="bold") fs = FontStyle.Bold;
                Font ft = new Font( ss[0].Replace("-", " "), Convert.ToInt32(ss[1]) , fs);
                // The text is measured on a first canvas with q.SW passed as the width limit, and
                // a second canvas is then sized to the measurement. Width shrinks to the measured
                // width only when it is within SW; height always becomes the measured height. E.g.
                // SW=300 and a measured 120.4x18.2 give a 121x19 canvas after Math.Ceiling.
                SizeF sif = i.DrawMeasureText(q.Text, ft, q.SW);
                
                float nw = q.SW;
                float nh = q.SH;
                if(sif.Width<=q.SW) nw = sif.Width;
                nh = sif.Height;

                i = new Draw2d((int)Math.Ceiling(nw), (int)Math.Ceiling(nh));
                i.DrawTextWrap(q.Text, cc, ft);
                img = i.Image;

                SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId);
            }

            else if( q.ActionName=="rotate" )
            {
                // Works on the layer's saved PNG; with no such file nothing is saved and null is
                // returned.
                img = GetLocalResource(q.TempPath, q.GUID, q.LayerId);
                if(img!=null)
                {
                    i = new Draw2d(img);
                    i.RotateImage(q.Degree);

                    // If either rotated side is below its target, DrawResizeKeepScale gets SW, SH.
                    // If both are strictly larger, the centre is cropped back. When one side
                    // equals its target and the other is larger, the rotated image is kept as is.
                    if(i.Width<q.SW || i.Height<q.SH) 
                    {
                        i.DrawResizeKeepScale(q.SW, q.SH);
                    }
                    else if(i.Width>q.SW && i.Height>q.SH)
                    {
                        // The crop offset is half the excess plus its odd remainder. E.g. width
                        // 205 against SW=200 leaves an excess of 5, giving an offset of 5/2 + 1 =
                        // 3, so the crop covers columns 3 to 202.
                        int deltaw = (i.Width - q.SW) % 2;
                        int deltah = (i.Height - q.SH) % 2;
                        i.DrawCrop((i.Width - q.SW) / 2 + deltaw, (i.Height - q.SH) / 2 + deltah, q.SW, q.SH);
                    }

                    img = i.Image;
                    SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId);
                }
            }

            else if( q.ActionName=="flipx" )
            {
                img = GetLocalResource(q.TempPath, q.GUID, q.LayerId);
                if(img!=null)
                {
                    i = new Draw2d(img);
                    // Reloads, flips and re-saves the layer under the same name; the 0 argument is
                    // passed as given.
                    i.RotateFlipX(0);
                    img = i.Image;
                    SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId);
                }
            }

            else if( q.ActionName=="flipy" )
            {
                img = GetLocalResource(q.TempPath, q.GUID, q.LayerId);
                if(img!=null)
                {
                    i = new Draw2d(img);
                    i.RotateFlipY(0);
                    img = i.Image;
                    SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId);
                }
            }

            else if( q.ActionName=="resize" )
            {
                img = GetLocalResource(q.TempPath, q.GUID, q.LayerId);
                if(img!=null)
                {
                    i = new Draw2d(img);
                    // Unlike the "new" branch, SW and SH go straight to ResizeTo with no zero-axis
                    // handling.
                    i.ResizeTo(q.SW, q.SH);
                    img = i.Image;
                    SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId);
                }
            }

            else if( q.ActionName=="crop" )
            {
                img = GetLocalResource(q.TempPath, q.GUID, q.LayerId);
                if(img!=null)
                {
                    i = new Draw2d(img);
                    // SX, SY give the crop origin within the saved layer, and SW, SH give the size
                    // of the kept area.
                    i.DrawCrop(q.SX, q.SY, q.SW, q.SH);
                    img = i.Image;
                    SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId);
                }
            }

            else if( q.ActionName=="copy" )
            {
                // Copies layer CopyId's file over this layer's file instead of going through
                // SaveToFragmentFile, and returns the copied image or null.
                img = GetLocalAndCopy(q.TempPath, q.GUID, q.LayerId, q.CopyId);
            }

            else if( q.ActionName=="pen" )
            {
                i = new Draw2d(q.SW, q.SH);
                Color cc = Color.Black;
                if(q.Color!=null && q.Color != "") cc = TranslateRgba( q.Color);

                // q.Text holds the stroke as "x_y|x_y|..." in the caller's coordinates. Each point
                // is shifted by SX, SY into canvas coordinates, e.g. "150_80" with SX=100, SY=50
                // becomes (50,30). Empty segments, such as the one after a trailing '|', are
                // skipped, and the array is trimmed to the points actually read.
                String[] ss = q.Text.Split('|');
                if(ss.Length>0)
                {
                    Point[] pts = new Point[ss.Length];
                    int n = 0;
                    for (int j=0; j<ss.Length; j++)
                    {
                        if( ss[j]==null || ss[j]=="" )
                        {
                            //NOP
                        }
                        else
                        {
                            String[] sss = ss[j].Split('_');
                            int ux = Convert.ToInt32(sss[0]) - q.SX;
                            int uy = Convert.ToInt32(sss[1]) - q.SY;
                            pts[n++] = new Point(ux, uy);
                        }
                    }
                    Array.Resize(ref pts, n);
                    i.DrawLines(pts, q.LineWidth, cc);
                }

                img = i.Image;
                SaveToFragmentFile(img, q.TempPath, q.GUID, q.LayerId );
            }

            return img;
        }

        #region Local Function
        /// <summary>
        /// Creates the resolved folder when it is missing, ignoring any error from that, then
        /// writes guid.layerid.png, deleting an existing file of that name first. A colon anywhere
        /// in temppath marks it as a physical path such as C:\temp; otherwise it is treated as
        /// virtual and mapped.
        /// </summary>
        private void SaveToFragmentFile(Bitmap img, String temppath, String guid, String layerid)
        {
            if(layerid=="base") layerid="0";
            if( temppath==null || temppath=="") 
				temppath = "~/ImageEditorTemp";
			string _temppath = (temppath.IndexOf(":") >= 0) ? temppath : HttpContext.Current.Server.MapPath(temppath);
			if(_temppath==null || _temppath=="") _temppath = HttpContext.Current.Server.MapPath("~/ImageEditorTemp");
			try {
				if( !Directory.Exists(_temppath) )
				    Directory.CreateDirectory( _temppath );
			} catch{}

            // A name with a directory part or a character invalid in file names fails
            // IsFragmentFileName. Here that throws, while the loaders return null instead.
            string filename = guid+"."+layerid+".png";
            if (!IsFragmentFileName(filename))
                throw new ArgumentException("Invalid fragment file name.");
            string fullname = Path.Combine(_temppath, filename);
			
            if (File.Exists(fullname))
        		File.Delete(fullname); 

            img.Save(fullname, ImageFormat.Png);
        }

        /// <summary>
        /// MakeCorrectPath first makes relative and ~/ URLs absolute against the current request.
        /// The result must be http or https and have the same authority (host plus any non-default
        /// port) as the request; otherwise null is returned before any download.
        /// </summary>
        private Bitmap GetRemoteResource(String url)
        {
            Bitmap img = null;

            // Only images of this site are fetched: no local files and no other hosts.
            Uri uri;
            if (!Uri.TryCreate(MakeCorrectPath(url), UriKind.Absolute, out uri)
                || (uri.Scheme != Uri.UriSchemeHttp && uri.Scheme != Uri.UriSchemeHttps)
                || uri.Authority != HttpContext.Current.Request.Url.Authority)
                return null;

            WebClient client = new WebClient();
            // Any download or decode failure is swallowed and yields null.
            try
            {
                byte[] Content = client.DownloadData( uri );
                MemoryStream ms = new MemoryStream(Content);
                img = (Bitmap)System.Drawing.Image.FromStream(ms);		
            }
            catch{}

            return img;
        }

        /// <summary>
        /// Accepts "r_g_b" or "r_g_b_a", optionally wrapped in "rgba(...)", with alpha as a decimal
        /// fraction parsed in the current culture. E.g. "rgba(255_0_0_0.5)" gives 0.5*255 = 127.5,
        /// which Convert.ToInt32 rounds to the even value 128. Any other part count yields black.
        /// </summary>
        private Color TranslateRgba(string rgba)
        {
            if(rgba==null || rgba=="") return Color.Black;
            rgba = rgba.Replace("rgba(", "").Replace(")", "");
            string[] ss = rgba.Split('_');
            if(ss.Length==3) 
            {
                return Color.FromArgb( Convert.ToInt32(ss[0]), Convert.ToInt32(ss[1]), Convert.ToInt32(ss[2]) );
            }
            else if(ss.Length==4) 
            {
                return Color.FromArgb( Convert.ToInt32(Convert.ToDecimal(ss[3]) * 255), Convert.ToInt32(ss[0]), Convert.ToInt32(ss[1]), Convert.ToInt32(ss[2]) );
            }
            else return Color.Black;
        }

        /// <summary>
        /// Loads guid.layerid.png for the edit actions. A null or empty layer id, a failed name
        /// check, or a missing file gives null. Unlike saving, a resolved folder that does not
        /// exist is not created; the path falls back to ~/ImageEditorTemp instead.
        /// </summary>
        private Bitmap GetLocalResource(String temppath, String guid, string layerid)
        {
            if(layerid==null || layerid=="" ) return null;
            if(layerid=="base") layerid="0";

            if( temppath==null || temppath=="") 
				temppath = "~/ImageEditorTemp";
			string _temppath = (temppath.IndexOf(":") >= 0) ? temppath : HttpContext.Current.Server.MapPath(temppath);
			if(_temppath==null || _temppath=="" || !Directory.Exists(_temppath) ) 
				_temppath = HttpContext.Current.Server.MapPath("~/ImageEditorTemp");
			
            string filename = guid+"."+layerid+".png";
            if(!IsFragmentFileName(filename)) return null;
            string fullname = Path.Combine(_temppath, filename);

            if(File.Exists(fullname)) 
            {
                // The bytes are read in full and their streams closed before decoding from memory,
                // so no handle stays open on the PNG when SaveToFragmentFile later deletes and
                // rewrites it.
                MemoryStream ms = new MemoryStream( ReadFileContent(fullname) );
                return (Bitmap)System.Drawing.Image.FromStream(ms);
            }
            else
            {
                return null;
            }

        }

        /// <summary>
        /// Copies the source layer file onto the target layer name, overwriting it, then reads the
        /// copy back. A missing source, a failed name check, or any copy or decode error gives
        /// null.
        /// </summary>
        private Bitmap GetLocalAndCopy(String temppath, String guid, string layerid, string copyid)
        {
            if(layerid==null || layerid=="" || copyid==null || copyid=="" ) return null;
            if(copyid=="base") copyid="0";

            if( temppath==null || temppath=="") 
				temppath = "~/ImageEditorTemp";
			string _temppath = (temppath.IndexOf(":") >= 0) ? temppath : HttpContext.Current.Server.MapPath(temppath);
			if(_temppath==null || _temppath=="" || !Directory.Exists(_temppath) ) 
				_temppath = HttpContext.Current.Server.MapPath("~/ImageEditorTemp");
			
			string copyName = guid+"."+copyid+".png";
			string layerName = guid+"."+layerid+".png";
			if(!IsFragmentFileName(copyName) || !IsFragmentFileName(layerName)) return null;
			string copyFile = Path.Combine(_temppath, copyName);
			string fullname = Path.Combine(_temppath, layerName);

			if(!File.Exists(copyFile)) return null;
			
			try
            {
                File.Copy(copyFile, fullname, true);
				MemoryStream ms = new MemoryStream( ReadFileContent(fullname) );
                return (Bitmap)System.Drawing.Image.FromStream(ms);
            }
            catch
            {
                return null;
            }
		}

        /// <summary>
        /// Turns a ~/ or /-rooted path into an absolute URL for the current request. A path
        /// containing a colon, or any other relative form, is returned unchanged.
        /// </summary>
        private string MakeCorrectPath(string path)
        {
            //Local_Absolute_Path
            // form:  '[A-Za-z]:\\'
            // e.g. :  C:\, D:\, E:\, ...etc.
            //Remote_Absolute_URL
            // form:  '*://*'
            // e.g. :  http://,  ftp://, mms://, rtsp://, ...etc.

            if(path==null) return "";

            if(path.IndexOf(":")>=0) return path;

            String FullUri = HttpContext.Current.Request.Url.AbsoluteUri;
            String SiteRoot = FullUri.Replace ( HttpContext.Current.Request.Url.PathAndQuery , "" ) ; // HTTP://127.0.0.1
            String AppRoot = HttpContext.Current.Request.ApplicationPath; 
            if(AppRoot==null) AppRoot = "";
            else
            {
                // An ApplicationPath of "/app/" becomes "/app", and the root application becomes
                // "".
                AppRoot = "/" + AppRoot.Trim('/');  //e.g. /protoweb 
                if(AppRoot == "/") AppRoot = "";
                else SiteRoot = SiteRoot.ToLower ().Replace ( AppRoot.ToLower() , "" );
            }

            if( path.IndexOf("~/")==0 )
            {
                return SiteRoot + AppRoot + path.Remove(0,1);
            }
            else if ( path.IndexOf("/")==0 )
            {
                //Full Path
                //form: "/filename.xml" "/sys/global/filename.png"
                return SiteRoot + path;
            }

            return  path;
        }


        /// <summary>
        /// Returns true only when the name has no character from Path.GetInvalidFileNameChars and
        /// equals its own file-name part, so it contains no directory component.
        /// </summary>
        private static bool IsFragmentFileName(string filename)
        {
            return filename.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
                && filename == Path.GetFileName(filename);
        }

        /// <summary>
        /// Sizes the buffer from the file's current length and reads that many bytes. On a read
        /// error the pre-sized buffer, still zero-filled, is returned. Both streams are closed in
        /// finally.
        /// </summary>
        private byte[] ReadFileContent(string filePath)
        {
            FileStream fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read);
            BinaryReader binaryReader = new BinaryReader(fileStream);

            long byteLength = (new FileInfo(filePath)).Length;
            byte[] buff = new byte[byteLength];

            try
            {
                buff = binaryReader.ReadBytes((Int32)byteLength);
            }
            catch
            {
            }
            finally
            {
                binaryReader.Close();
                fileStream.Close();
            }

            return buff;
        }
        #endregion
    }
}
