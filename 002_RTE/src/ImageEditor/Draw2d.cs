/*
 * Keeps one bitmap canvas and edits it with GDI+: it can resize, flip, rotate, crop and move
 * regions, and draw lines, rectangles, ellipses, arcs, text and other images. The canvas starts
 * from a size, from an image file, or as a copy of another image. Most edits either draw onto the
 * current bitmap through a new Graphics, or build a new bitmap and swap it into the field, so the
 * Image property can return a different object after an edit. SaveTo and Save write out the
 * current canvas, while Copy and Symbols return new bitmaps and leave it alone. Draw2dParams is a
 * separate bag of named values for one editing action.
 */
using System;
using System.Drawing;
using System.IO;
using System.Web;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;


namespace RTE.ImageEditor
{
    /// <summary>
    ///功能：在画布上画图
    ///时间：2008-11-21
    /// </summary>
    public class Draw2d
    {

        /// <summary>
        /// 画布宽度
        /// </summary>
        public int Width
        {
            // Reads through to the current bitmap, so it throws if no canvas has been set yet, as
            // happens after the parameterless constructor until SetImage runs.
            get { return _canvas.Width; }
        }
        /// <summary>
        /// 画布高度
        /// </summary>
        public int Height
        {
            get { return _canvas.Height; }
        }
        /// <summary>
        /// 画布图片
        /// </summary>
        public Bitmap Image
        {
            // Returns the live bitmap, not a copy. Drawing on it changes the canvas. Methods that
            // replace the field, such as ResizeTo, Cut, RotateImage with a leftover angle,
            // DrawCrop and DrawResizeKeepScale, leave earlier references pointing at the old
            // bitmap.
            get { return _canvas; }
        }

        /// <summary>
        /// The single image every method reads from or draws onto. It is null only after the
        /// parameterless constructor.
        /// </summary>
        private Bitmap _canvas = null; //背景画布

        /// <summary>
        /// 新建画布
        /// </summary>
        /// <param name="width">宽度</param>
        /// <param name="height">高度</param>
        public Draw2d(int width, int height)
        {
            // A new 32bpp ARGB bitmap starts with every pixel zero, which is transparent black, so
            // drawing on it keeps an alpha channel.
            var _bitmap = new Bitmap(width, height, PixelFormat.Format32bppArgb);
            _bitmap.MakeTransparent();
            _canvas = _bitmap;
        }
        /// <summary>
        /// 创建指定图片的画布
        /// </summary>
        /// <param name="filename">图像文件名</param>
        public Draw2d(string filename)
        {
            // 打开文件
            FileStream fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
            //读取文件的byte[]
            byte[] bytes = new byte[fs.Length];
            // The whole file is read into memory first, so the decoded bitmap rests on the
            // MemoryStream and not on the file handle. That lets the file be closed at the end
            // while the image stays usable. A read error is swallowed here, and decoding then
            // works on whatever bytes were filled.
            try
            {
                fs.Read(bytes, 0, Convert.ToInt32(fs.Length));
            }
            catch { }
            MemoryStream memStream = new MemoryStream(bytes);
            // The second argument asks GDI+ to apply colour management embedded in the file.
            _canvas = (Bitmap)System.Drawing.Image.FromStream(memStream, true);

            // Graphics.FromImage cannot draw on indexed pixel formats, and these formats also lack
            // a full alpha channel. Such images are redrawn into a new Bitmap, which has the
            // default 32bpp ARGB format, so the drawing methods can work on them.
            if (_canvas.PixelFormat == PixelFormat.Format1bppIndexed ||
                _canvas.PixelFormat == PixelFormat.Format4bppIndexed ||
                _canvas.PixelFormat == PixelFormat.Format8bppIndexed ||
                _canvas.PixelFormat == PixelFormat.Format16bppArgb1555 ||
                _canvas.PixelFormat == PixelFormat.DontCare ||
                _canvas.PixelFormat == PixelFormat.Undefined ||
                _canvas.PixelFormat == PixelFormat.Format16bppGrayScale)
            {
                // Copies the decoded pixels into the new format. The decoded bitmap is then
                // disposed, because only the converted copy is kept.
                Bitmap _bitmap = new Bitmap(_canvas);
                _bitmap.MakeTransparent();
                _canvas.Dispose();
                _canvas = _bitmap;
            }

            // Closed only after decoding, which works from the in-memory copy of the bytes.
            fs.Close();
        }
        /// <summary>
        /// 复制画布
        /// </summary>
        /// <param name="bmp"></param>
        public Draw2d(Image bmp)
        {
            // Copies the image instead of keeping the caller's object, so later edits never touch
            // the source.
            SetImage(bmp);
        }
        /// <summary>
        /// Leaves the canvas null; SetImage must be called before any member that reads the canvas.
        /// </summary>
        public Draw2d()
        {
        }
        /// <summary>
        /// 复制画布
        /// </summary>
        /// <param name="bmp"></param>
        public void SetImage(System.Drawing.Image bmp)
        {
            // new Bitmap(image) draws the source into a fresh bitmap at its size, so the canvas
            // owns its own pixels. This is the path that Clone and the Image-taking constructor
            // use.
            _canvas = new Bitmap(bmp);
        }
        /// <summary>
        /// 复制一个Draw2d
        /// </summary>
        public Draw2d Clone()
        {
            // Goes through the copying constructor, so the clone and this canvas can be edited
            // independently.
            return new Draw2d(Image);
        }
        /// <summary>
        /// 保存为图片
        /// </summary>
        /// <param name="filename">文件名</param>
        /// <returns>比较保存是否成功</returns>
        public bool SaveTo(string filename)
        {
            bool rc = true;
            // Strips the leading dot from the extension: "a.JPG" gives "JPG". A name with no
            // extension gives an empty string, and Remove then throws before the try block is
            // reached.
            string type = Path.GetExtension(filename).Remove(0, 1);
            try
            {
                // Any save error, such as a bad path or a format GDI+ cannot encode, is caught and
                // reported only through the false return value.
                _canvas.Save(filename, GetImageFormat((string)type));
            }
            catch
            {
                rc = false;
            }
            return rc;
        }
        /// <summary>
        /// 根据扩展名得到文件格式
        /// </summary>
        /// <param name="type">扩展名</param>
        /// <returns>图片格式</returns>
        private ImageFormat GetImageFormat(string type)
        {
            // PNG is the fallback for any extension not listed below, including an empty one.
            ImageFormat raw = ImageFormat.Png;

            // Lower-casing makes the match case-insensitive, so "JPEG" and "jpeg" both pick JPEG.
            if (type != null && type != "") type = type.ToLower();
            switch (type)
            {
                case "jpg":
                case "jpeg":
                    raw = ImageFormat.Jpeg;
                    break;
                case "tiff":
                    raw = ImageFormat.Tiff;
                    break;
                case "bmp":
                    raw = ImageFormat.Bmp;
                    break;
                case "gif":
                    raw = ImageFormat.Gif;
                    break;
                case "ico":
                    raw = ImageFormat.Icon;
                    break;
                // Both metafile extensions map to the WMF format.
                case "wmf":
                case "emf":
                    raw = ImageFormat.Wmf;
                    break;
            }

            return raw;
        }

        /// <summary>
        /// Writes the canvas into the caller's stream in the given format. Failures are only
        /// printed to the console, so the stream may be left empty or partly written with no sign
        /// to the caller.
        /// </summary>
        public void Save(MemoryStream mms, System.Drawing.Imaging.ImageFormat RawFormat)
        {
            try
            {
                _canvas.Save(mms, RawFormat);
            }
            catch (Exception e)
            {
                Console.Write(e.Message);
            }
        }
        /// <summary>
        /// 缩放图像
        /// </summary>
        /// <param name="width">图像宽度</param>
        /// <param name="height">图像高度</param>
        public void ResizeTo(int width, int height)
        {
            // The whole old canvas is stretched into the new size with no aspect-ratio correction;
            // for example, 400×300 to 200×200 squeezes the width more than the height.
            var _bmp = new Bitmap(width, height);
            var _gh = Graphics.FromImage(_bmp);
            _gh.InterpolationMode = InterpolationMode.HighQualityBicubic;
            // The source rectangle uses the Width and Height properties, which still read the old
            // canvas because the field is only swapped on the next line.
            _gh.DrawImage(_canvas, new System.Drawing.Rectangle(0, 0, width, height), new System.Drawing.Rectangle(0, 0, Width, Height), GraphicsUnit.Pixel);
            _canvas = _bmp;
            _gh.Dispose();

        }
        /// <summary>
        /// 水平翻转
        /// </summary>
        public void RotateFlipX(int angle)
        {
            // Mirrors left to right in place. The size stays the same, and the angle argument
            // plays no part.
            _canvas.RotateFlip(RotateFlipType.RotateNoneFlipX);
        }
        /// <summary>
        /// 垂直翻转
        /// </summary>
        public void RotateFlipY(int angle)
        {

            // Rotating 180 degrees and then flipping on X gives the same result as a plain
            // vertical mirror.
            _canvas.RotateFlip(RotateFlipType.Rotate180FlipX);
        }

        /// <summary>
        /// 裁剪图像
        /// </summary>
        /// <param name="x">开始坐标的 x 值</param>
        /// <param name="y">开始坐标的 y 值</param>
        /// <param name="width">从开始坐标开始在 x 方向的宽度</param>
        /// <param name="height">从开始坐标开始在 y 方向的高度</param>
        public void Cut(int x, int y, int width, int height)
        {
            // The crop is clamped to the canvas edge. With a 100-pixel-wide canvas, x = 80 and
            // width = 50 give w = 20. If x is at or past the right edge, w is zero or negative and
            // the Bitmap constructor throws; the same holds for y and height.
            int w;
            if (_canvas.Width - x < width)
            {
                w = _canvas.Width - x;
            }
            else
            {
                w = width;
            }
            int h;
            if (_canvas.Height - y < height)
            {
                h = _canvas.Height - y;
            }
            else
            {
                h = height;
            }

            Bitmap k = new Bitmap(w, h);
            // Copying the resolution keeps the cropped bitmap's DPI metadata the same as the
            // source.
            if (_canvas.HorizontalResolution > 0) k.SetResolution(_canvas.HorizontalResolution, _canvas.VerticalResolution);
            Graphics g = Graphics.FromImage(k);
            g.InterpolationMode = InterpolationMode.HighQualityBicubic;
            // The source and destination rectangles are the same size, so pixels are copied one to
            // one without scaling.
            g.DrawImage(_canvas, new Rectangle(0, 0, w, h), new Rectangle(x, y, w, h), GraphicsUnit.Pixel);
            _canvas = k;
        }

        /// <summary>
        /// 旋转图像
        /// </summary>
        /// <param name="angle">旋转角度</param>
        public void RotateImage(int angle)
        {
            // Normalises to 0–359; for example, -30 % 360 is -30, which the next step turns into
            // 330.
            angle = angle % 360;

            //负数转换为正数
            if (angle < 0) angle = angle + 360;

            //调整图块大小
            if (270 <= angle)
            {
                // Quarter turns are done exactly with RotateFlip, which swaps width and height for
                // 90 and 270. Only the remainder below 90 degrees needs resampling: 330 becomes a
                // 270 turn plus 60 degrees left over.
                _canvas.RotateFlip(RotateFlipType.Rotate270FlipNone);
                angle = angle - 270;
            }
            else if (180 <= angle)
            {
                _canvas.RotateFlip(RotateFlipType.Rotate180FlipNone);
                angle = angle - 180;
            }
            else if (90 <= angle)
            {
                _canvas.RotateFlip(RotateFlipType.Rotate90FlipNone);
                angle = angle - 90;
            }

            //如果还剩角度的话
            if (0 < angle)
            {
                // The leftover angle is in the range 1–89. Width and height are the bounding box
                // of the canvas rotated by it. For a 100×50 canvas at 30 degrees: width =
                // ceil(50·0.5 + 100·0.866) = 112 and height = ceil(100·0.5 + 50·0.866) = 94.
                double theta = angle * Math.PI / 180; //弧度
                int width = (int)Math.Ceiling(_canvas.Height * Math.Sin(theta) + _canvas.Width * Math.Cos(theta));
                int height = (int)Math.Ceiling(_canvas.Width * Math.Sin(theta) + _canvas.Height * Math.Cos(theta));
                //生成比整图大一圈的底图
                Bitmap dest = new Bitmap(width, height * 2);
                // The scratch bitmap is twice the needed height, so the rotated image fits inside
                // it before the crop further down.
                if (_canvas.HorizontalResolution > 0) dest.SetResolution(_canvas.HorizontalResolution, _canvas.VerticalResolution);

                //Graphics对象
                Graphics graph = Graphics.FromImage(dest);
                graph.InterpolationMode = InterpolationMode.HighQualityBicubic;
                graph.SmoothingMode = SmoothingMode.HighQuality;

                //反射
                Matrix matrix = new Matrix(1f, 0, 0, -1f, 0, 0);
                // Mirrors the y axis and shifts it down by the canvas height, so y becomes H − y.
                // The rotation below then works in a y-up frame.
                matrix.Translate(0, _canvas.Height, MatrixOrder.Append);
                graph.Transform = matrix;

                //以原点旋转中心
                Matrix imgMatrix = new Matrix();
                // Turns the three corner points about the origin by the leftover angle.
                imgMatrix.RotateAt(-angle, new Point(0, 0), MatrixOrder.Append);
                imgMatrix.Translate(0, 0, MatrixOrder.Append);

                //设置原图
                GraphicsPath path = new GraphicsPath();
                // DrawImage with three points maps the image's upper-left, upper-right and
                // lower-left corners onto them. Before the transforms these are (0,H), (W,H) and
                // (0,0), which after the y mirror sit back at their normal places.
                path.AddPolygon(new System.Drawing.Point[ 3] { new System.Drawing.Point(0, _canvas.Height), new System.Drawing.Point(_canvas.Width, _canvas.Height), new System.Drawing.Point(0, 0) });
                path.Transform(imgMatrix);
                PointF[] pointArray = path.PathPoints;
                graph.DrawImage(_canvas, pointArray);

                graph.ResetTransform();

                //获取原图大小
                int top = _canvas.Height;

                //生成新的_canvas
                _canvas = new Bitmap(width, height);
                if (dest.HorizontalResolution > 0) _canvas.SetResolution(dest.HorizontalResolution, dest.VerticalResolution);
                Graphics g = Graphics.FromImage(_canvas);
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                g.SmoothingMode = SmoothingMode.HighQuality;
                // Copies a window of the final size out of the scratch bitmap, starting floor(H·(1
                // − cos θ)) pixels down. For the 100×50 example at 30 degrees, that is
                // floor(50·0.134) = 6.
                g.DrawImage(dest, new Rectangle(0, 0, width, height), new Rectangle(0, (int)Math.Floor(top * (1 - Math.Cos(theta))), width, height), GraphicsUnit.Pixel);
            }
        }

        /// <summary>
        /// 复制
        /// </summary>
        /// <param name="sx">开始坐标的 x 值</param>
        /// <param name="sy">开始坐标的 y 值</param>
        /// <param name="sw">从开始坐标开始在 x 方向的宽度</param>
        /// <param name="sh">从开始坐标开始在 y 方向的高度</param>
        /// <returns>复制的Bitmap</returns>
        public Bitmap Copy(int sx, int sy, int sw, int sh)
        {
            // No clamping is done: parts of the rectangle outside the canvas stay transparent in
            // the result, and a zero or negative size makes the Bitmap constructor throw.
            Rectangle rect = new Rectangle(sx, sy, sw, sh);

            Bitmap k = new Bitmap(rect.Width, rect.Height);
            // Matching the canvas resolution matters for Move, which draws this bitmap with
            // DrawImage(image, x, y). That call sizes the image by DPI, so equal DPI keeps the
            // paste at one pixel per pixel.
            if (_canvas.HorizontalResolution > 0) k.SetResolution(_canvas.HorizontalResolution, _canvas.VerticalResolution);

            Graphics g = Graphics.FromImage(k);
            g.SmoothingMode = SmoothingMode.HighQuality;
            g.DrawImage(_canvas, new Rectangle(0, 0, k.Width, k.Height), rect, GraphicsUnit.Pixel);

            return k;
        }

        /// <summary>
        /// 移动
        /// </summary>
        /// <param name="sx">开始移动坐标的 x 值</param>
        /// <param name="sy">开始移动坐标的 y 值</param>
        /// <param name="sw">从开始坐标开始在 x 方向的宽度</param>
        /// <param name="sh">从开始坐标开始在 y 方向的高度</param>
        /// <param name="tox">移动到的 x 坐标</param>
        /// <param name="toy">移动到的 y 坐标</param>
        public void Move(int sx, int sy, int sw, int sh, int tox, int toy)
        {
            // The region is copied before the fill below. Reversing these two steps would move a
            // white block instead of the content.
            Bitmap bitmap = Copy(sx, sy, sw, sh);
            Rectangle rectFill = new Rectangle(sx, sy, sw, sh);

            Graphics g = Graphics.FromImage(_canvas);
            g.SmoothingMode = SmoothingMode.HighQuality;

            // The vacated area is painted opaque white, not transparent. The copy is then drawn
            // unscaled with its top-left corner at (tox, toy), and it may overlap the source area.
            g.FillRectangle(new SolidBrush(Color.White), rectFill);
            g.DrawImage(bitmap, tox, toy);
        }

        /// <summary>
        /// 添加表情
        /// </summary>
        /// <param name="imagePath">表情图片的路径</param>
        /// <returns>添加后的Bitmap</returns>
        public Bitmap Symbols(string imagePath)
        {
            // The result is a new transparent bitmap the size of the canvas, not a copy of it. The
            // canvas itself is left unchanged.
            Bitmap result = new Bitmap(Width, Height);
            Graphics resultgraphics = Graphics.FromImage(result);

            // The path is resolved through the current web request, so this method works only
            // while a request is being handled.
            FileStream fs = new FileStream(HttpContext.Current.Server.MapPath(imagePath), FileMode.Open, FileAccess.Read);
            byte[] bytes = new byte[fs.Length];
            try
            {
                fs.Read(bytes, 0, Convert.ToInt32(fs.Length));
            }
            catch { }
            MemoryStream memStream = new MemoryStream(bytes);
            Bitmap bitmap = (Bitmap)System.Drawing.Image.FromStream(memStream, true);
            fs.Close();

            Bitmap symbols = new Bitmap(bitmap.Size.Width, bitmap.Size.Height);
            // The colour is taken from the still-empty bitmap, so it is the zero value. The
            // symbol's own pixels are then drawn over it.
            symbols.MakeTransparent(symbols.GetPixel(0, 0));

            Graphics g = Graphics.FromImage(symbols);

            Rectangle rectSource = new Rectangle(0, 0, bitmap.Size.Width, bitmap.Size.Height);
            g.DrawImage(bitmap, rectSource, 0, 0, bitmap.Size.Width, bitmap.Size.Height, GraphicsUnit.Pixel);
            g.Dispose();

            //把表情绘制在画布左上角
            resultgraphics.DrawImage(symbols, new Rectangle(0, 0, symbols.Width, symbols.Height), rectSource, GraphicsUnit.Pixel);
            resultgraphics.Dispose();

            return result;
        }

        /// <summary>
        /// 画线
        /// </summary>
        /// <param name="points">线的数组</param>
        /// <param name="linewidth">线宽</param>
        /// <param name="linecolor">画线的颜色</param>
        public void DrawLines(Point[] points, int linewidth, Color linecolor)
        {
            // Each drawing call gets a new Graphics on the current bitmap, so it always draws on
            // whatever canvas the last edit left in place.
            Graphics g = Graphics.FromImage(_canvas);
            g.SmoothingMode = SmoothingMode.HighQuality;
            Pen p = new Pen(linecolor, linewidth);

            g.DrawLines(p, points);
        }

        /// <summary>
        /// 画线
        /// </summary>
        /// <param name="pFrom">起始点</param>
        /// <param name="pTo">结束点</param>
        /// <param name="linewidth">线宽</param>
        /// <param name="linecolor">画线的颜色</param>
        public void DrawLine(Point pFrom, Point pTo, int linewidth, Color linecolor)
        {
            Graphics g = Graphics.FromImage(_canvas);
            g.SmoothingMode = SmoothingMode.HighQuality;
            Pen p = new Pen(linecolor, linewidth);

            g.DrawLine(p, pFrom, pTo);
        }

        /// <summary>
        /// 画线
        /// </summary>
        /// <param name="fromx">起始点坐标的 x 值</param>
        /// <param name="fromy">起始点坐标的 y 值</param>
        /// <param name="tox">结束点的 x 坐标</param>
        /// <param name="toy">结束点的 y 坐标</param>
        /// <param name="linewidth">线宽</param>
        /// <param name="linecolor">画线的颜色</param>
        public void DrawLine(int fromx, int fromy, int tox, int toy, int linewidth, Color linecolor)
        {
            // Wraps the coordinates into points and delegates to the Point overload, which applies
            // the same smoothing and pen.
            DrawLine(new Point(fromx, fromy), new Point(tox, toy), linewidth, linecolor);
        }

        /// <summary>
        /// 画矩形
        /// </summary>
        /// <param name="r">矩形</param>
        /// <param name="linewidth">边线线宽</param>
        /// <param name="linecolor">矩形边线颜色</param>
        /// <param name="fillcolor">矩形填充颜色设置为 System.Drawing.Color.Empty 则不填充</param>
        public void DrawRectangle(Rectangle r, int linewidth, Color linecolor, Color fillcolor)
        {
            // No smoothing mode is set here, so rectangle edges use the GDI+ default.
            Graphics g = Graphics.FromImage(_canvas);

            Pen p = new Pen(linecolor, linewidth);
            g.DrawRectangle(p, r);

            // Color.Empty means no fill. The fill is painted after the border, so it covers the
            // border's inner half.
            if (fillcolor != Color.Empty)
                g.FillRectangle(new SolidBrush(fillcolor), r);
        }

        /// <summary>
        /// 画矩形
        /// </summary>
        /// <param name="lefttop">左上角坐标</param>
        /// <param name="rightbottom">右下角坐标</param>
        /// <param name="linewidth">边线线宽</param>
        /// <param name="linecolor">边线颜色</param>
        /// <param name="fillcolor">矩形填充颜色设置为 System.Drawing.Color.Empty 则不填充</param>
        public void DrawRectangle(Point lefttop, Point rightbottom, int linewidth, Color linecolor, Color fillcolor)
        {
            // Converts two corners into position and size. For example, (10,20) and (60,50) give a
            // rectangle 50 wide and 30 high at (10,20).
            DrawRectangle(new Rectangle(lefttop.X, lefttop.Y, rightbottom.X - lefttop.X, rightbottom.Y - lefttop.Y), linewidth, linecolor, fillcolor);
        }

        /// <summary>
        /// 画矩形
        /// </summary>
        /// <param name="sx">起始位置的 x 值</param>
        /// <param name="sy">起始位置的 y 值</param>
        /// <param name="sw">矩形的宽度</param>
        /// <param name="sh">矩形的高度</param>
        /// <param name="linewidth">边线线宽</param>
        /// <param name="linecolor">边线颜色</param>
        /// <param name="fillcolor">矩形填充颜色设置为 System.Drawing.Color.Empty 则不填充</param>
        public void DrawRectangle(int sx, int sy, int sw, int sh, int linewidth, Color linecolor, Color fillcolor)
        {
            // Delegates to the Rectangle overload, so border and fill behave the same way there.
            DrawRectangle(new Rectangle(sx, sy, sw, sh), linewidth, linecolor, fillcolor);
        }

        /// <summary>
        /// 写字
        /// </summary>
        /// <param name="text">输出的字符串</param>
        /// <param name="p">输出的点</param>
        /// <param name="fontcolor">字体颜色</param>
        /// <param name="font">字体</param>
        public void DrawText(string text, Point p, Color fontcolor, Font font)
        {
            Graphics g = Graphics.FromImage(_canvas);

            g.SmoothingMode = SmoothingMode.HighQuality;
            // ClearType grid fitting plus the point position give single-line output at (p.X,
            // p.Y). Only explicit line breaks in the text start new lines.
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

            g.DrawString(text, font, new SolidBrush(fontcolor), (float)p.X, (float)p.Y, StringFormat.GenericDefault);
        }
        public void DrawTextWrap(string text, Color fontcolor, Font font)
        {
            Graphics g = Graphics.FromImage(_canvas);

            g.SmoothingMode = SmoothingMode.HighQuality;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

            // The layout box is the whole canvas. Text wraps at the canvas width and is clipped at
            // its bottom.
            g.DrawString(text, font, new SolidBrush(fontcolor), new RectangleF(0, 0, Width, Height), StringFormat.GenericDefault);
        }
        public SizeF DrawMeasureText(string text, Font font, int mw)
        {
            Graphics g = Graphics.FromImage(_canvas);

            // Draws nothing; it only measures on a Graphics from this canvas. The result gives the
            // size the text needs when wrapped at mw pixels, so passing Width predicts the layout
            // of DrawTextWrap.
            SizeF CSize = g.MeasureString(text, font, mw, StringFormat.GenericDefault);
            return CSize;
        }

        /// <summary>
        /// 画椭圆
        /// </summary>
        /// <param name="r">椭圆的外接矩形</param>
        /// <param name="linewidth">边线线宽</param>
        /// <param name="linecolor">椭圆边线颜色</param>
        /// <param name="fillcolor">椭圆填充颜色设置为 System.Drawing.Color.Empty 则不填充</param>
        public void DrawEllipse(Rectangle r, int linewidth, Color linecolor, Color fillcolor)
        {
            Graphics g = Graphics.FromImage(_canvas);
            g.SmoothingMode = SmoothingMode.HighQuality;

            Pen p = new Pen(linecolor, linewidth);
            g.DrawEllipse(p, r);

            // As with rectangles, Color.Empty skips the fill, and a fill is painted over the inner
            // half of the border.
            if (fillcolor != Color.Empty)
                g.FillEllipse(new SolidBrush(fillcolor), r);
        }

        /// <summary>
        /// 画椭圆
        /// </summary>
        /// <param name="lefttop">顶点坐标</param>
        /// <param name="rightbottom">底边坐标</param>
        /// <param name="linewidth">边线线宽</param>
        /// <param name="linecolor">椭圆边线颜色</param>
        /// <param name="fillcolor">椭圆填充颜色设置为 System.Drawing.Color.Empty 则不填充</param>
        public void DrawEllipse(Point lefttop, Point rightbottom, int linewidth, Color linecolor, Color fillcolor)
        {
            // Builds the bounding rectangle from two corners: (0,0) and (40,20) give a 40×20
            // ellipse.
            DrawEllipse(new Rectangle(lefttop.X, lefttop.Y, rightbottom.X - lefttop.X, rightbottom.Y - lefttop.Y), linewidth, linecolor, fillcolor);
        }

        /// <summary>
        /// 画椭圆
        /// </summary>
        /// <param name="sx">开始坐标 x 值</param>
        /// <param name="sy">开始坐标 y 值</param>
        /// <param name="sw">外接矩形的宽度</param>
        /// <param name="sh">外接矩形的高度</param>
        /// <param name="linewidth">边线线宽</param>
        /// <param name="linecolor">椭圆边线颜色</param>
        /// <param name="fillcolor">椭圆填充颜色设置为 System.Drawing.Color.Empty 则不填充</param>
        public void DrawEllipse(int sx, int sy, int sw, int sh, int linewidth, Color linecolor, Color fillcolor)
        {
            // Delegates to the Rectangle overload with the same border and fill handling.
            DrawEllipse(new Rectangle(sx, sy, sw, sh), linewidth, linecolor, fillcolor);
        }

        /// <summary>
        /// 画弧
        /// </summary>
        /// <param name="r">对应椭圆的矩形</param>
        /// <param name="linewidth">线宽</param>
        /// <param name="linecolor">线颜色</param>
        /// <param name="startangle">起始角度</param>
        /// <param name="sweepAngle">终止角度</param>
        public void DrawArc(Rectangle r, int linewidth, Color linecolor, float startangle, float sweepAngle)
        {
            Graphics g = Graphics.FromImage(_canvas);
            g.SmoothingMode = SmoothingMode.HighQuality;

            Pen p = new Pen(linecolor, (float)linewidth);
            // GDI+ takes both angles in degrees, measured clockwise from the x axis. The last
            // value is used as the sweep length counted from startangle.
            g.DrawArc(p, r, startangle, sweepAngle);
        }

        /// <summary>
        /// 裁剪区域，生成新的画布
        /// </summary>
        /// <param name="sx">起始位置的 x 值</param>
        /// <param name="sy">起始位置的 y 值</param>
        /// <param name="sw">裁剪的宽度</param>
        /// <param name="sh">裁剪的高度</param>
        public void DrawCrop(int sx, int sy, int sw, int sh)
        {
            // Unlike Cut, nothing is clamped: areas of the rectangle outside the canvas stay
            // transparent, and the result always has the requested size.
            Bitmap bitmap = new Bitmap(sw, sh);
            Graphics g = Graphics.FromImage(bitmap);
            g.InterpolationMode = InterpolationMode.HighQualityBicubic;
            g.SmoothingMode = SmoothingMode.HighQuality;
            g.DrawImage(_canvas, new System.Drawing.Rectangle(0, 0, sw, sh), new System.Drawing.Rectangle(sx, sy, sw, sh), GraphicsUnit.Pixel);
            _canvas = bitmap;
            g.Dispose();
        }

        /// <summary>
        /// Does not scale. It centres the unchanged image on a new rw×rh canvas. For example,
        /// 100×50 into 200×100 places it at (50,25). A smaller target crops equal margins, and
        /// integer division drops half pixels: 101 wide into 200 gives x = 49.
        /// </summary>
        public void DrawResizeKeepScale(int rw, int rh)
        {
            Bitmap bitmap = new Bitmap(rw, rh);
            Graphics g = Graphics.FromImage(bitmap);
            g.InterpolationMode = InterpolationMode.HighQualityBicubic;
            g.SmoothingMode = SmoothingMode.HighQuality;
            g.DrawImage(_canvas, new Rectangle((rw - Width) / 2, (rh - Height) / 2, Width, Height), new Rectangle(0, 0, Width, Height), GraphicsUnit.Pixel);
            _canvas = bitmap;
            g.Dispose();
        }

        public void DrawImage(Image img, Rectangle r)
        {
            Graphics g = Graphics.FromImage(_canvas);
            g.InterpolationMode = InterpolationMode.HighQualityBicubic;
            g.SmoothingMode = SmoothingMode.HighQuality;
            // Stretches img to fill r on the current canvas, with bicubic interpolation when it is
            // scaled.
            g.DrawImage(img, r);
            g.Dispose();
        }
        public void AlphaDrawImage(Image img, Rectangle r, int alpha)
        {
            Graphics g = Graphics.FromImage(_canvas);
            g.InterpolationMode = InterpolationMode.HighQualityBicubic;
            g.SmoothingMode = SmoothingMode.HighQuality;

            // Draws img stretched into r with bicubic interpolation, in the same way as DrawImage.
            g.DrawImage(img, r);
            g.Dispose();
        }
    }

    /// <summary>
    /// Draw2d的参数
    /// </summary>
    public class Draw2dParams
    {
        /// <summary>
        /// 产生图片的标识
        /// </summary>
        public string GUID
        {
            set { _guid = value; }
            get { return _guid; }
        }
        /// <summary>
        /// 临时文件的路径
        /// </summary>
        public string TempPath
        {
            set { _temppath = value; }
            get { return _temppath; }
        }
        /// <summary>
        /// 画布标识
        /// </summary>
        public string LayerId
        {
            set { _layerid = value; }
            get { return _layerid; }
        }
        /// <summary>
        /// 动作名
        /// </summary>
        public string ActionName
        {
            set { _actionname = value; }
            get { return _actionname; }
        }
        /// <summary>
        /// 操作起始位置的 x 值
        /// </summary>
        public int SX
        {
            set { _sx = value; }
            get { return _sx; }
        }
        /// <summary>
        /// 操作起始位置的 y 值
        /// </summary>
        public int SY
        {
            set { _sy = value; }
            get { return _sy; }
        }
        /// <summary>
        /// 操作的宽度
        /// </summary>
        public int SW
        {
            set { _sw = value; }
            get { return _sw; }
        }
        /// <summary>
        /// 操作的高度
        /// </summary>
        public int SH
        {
            set { _sh = value; }
            get { return _sh; }
        }
        /// <summary>
        /// 操作结尾位置的 x 值
        /// </summary>
        public int TX
        {
            set { _tx = value; }
            get { return _tx; }
        }
        /// <summary>
        /// 操作结尾位置的 y 值
        /// </summary>
        public int TY
        {
            set { _ty = value; }
            get { return _ty; }
        }
        /// <summary>
        /// 操作旋转的角度
        /// </summary>
        public int Degree
        {
            set { _degree = value; }
            get { return _degree; }
        }
        /// <summary>
        /// 文字内容
        /// </summary>
        public string Text
        {
            set { _text = value; }
            get { return _text; }
        }
        /// <summary>
        /// 粘贴的标识
        /// </summary>
        public string ImgUrl
        {
            set { _imgurl = value; }
            get { return _imgurl; }
        }
        /// <summary>
        /// 剪贴图片的标识
        /// </summary>
        public string CopyId
        {
            set { _copyid = value; }
            get { return _copyid; }
        }
        /// <summary>
        /// 线条的颜色
        /// </summary>
        public string Color
        {
            set { _color = value; }
            get { return _color; }
        }
        /// <summary>
        /// 线宽
        /// </summary>
        public int LineWidth
        {
            set { _linewidth = value; }
            get { return _linewidth; }
        }
        /// <summary>
        /// Strings start empty and numbers at zero, so a value never set reads as "" or 0, never
        /// null. Passing null through the constructor or a setter still stores null.
        /// </summary>
        private string _guid = "";
        private string _temppath = "";
        private string _layerid = "";
        private string _actionname = "";
        private int _sx = 0;
        private int _sy = 0;
        private int _sw = 0;
        private int _sh = 0;
        private int _tx = 0;
        private int _ty = 0;
        private int _degree = 0;
        private int _linewidth = 0;
        private string _text = "";
        private string _imgurl = "";
        private string _copyid = "";
        private string _color = "";
        /// <summary>
        /// 构造函数，默认的构造函数
        /// </summary>
        public Draw2dParams() { }
        /// <summary>
        /// 自定义构造函数
        /// </summary>
        /// <param name="guid">标识</param>
        /// <param name="temppath">临时文件存放路径</param>
        /// <param name="layerid">图层ID</param>
        /// <param name="actionname">动作名</param>
        /// <param name="sx">操作起始位置的 x 值</param>
        /// <param name="sy">操作起始位置的 y 值</param>
        /// <param name="sw">操作的宽度</param>
        /// <param name="sh">操作的高度</param>
        /// <param name="tx">操作结尾位置的 x 值</param>
        /// <param name="ty">操作结尾位置的 y 值</param>
        /// <param name="degree">操作旋转的角度</param>
        /// <param name="text">文字内容</param>
        /// <param name="imgurl">粘贴的标识</param>
        /// <param name="copyid">剪贴图片的标识</param>
        /// <param name="color">线条的颜色</param>
        /// <param name="linewidth">线的粗细</param>
        public Draw2dParams(string guid, string temppath, string layerid, string actionname, int sx, int sy, int sw, int sh, int tx, int ty, int degree, string text, string imgurl, string copyid, string color, int linewidth)
        {
            // Each value goes through its property setter, with no checking or conversion; the
            // colour stays a string.
            GUID = guid;
            TempPath = temppath;
            LayerId = layerid;
            ActionName = actionname;
            SX = sx;
            SY = sy;
            SW = sw;
            SH = sh;
            TX = tx;
            TY = ty;
            Degree = degree;
            Text = text;
            ImgUrl = imgurl;
            CopyId = copyid;
            Color = color;
            LineWidth = linewidth;
        }
    }
}
