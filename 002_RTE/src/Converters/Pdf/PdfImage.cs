/*
 * Models an image XObject, passing Image to its base and exposing size, colour, sampling and mask
 * entries as typed properties. Integer getters fall back to 0, flag getters fall back to false,
 * and object entries read as null when they are missing.
 */
namespace RTE.Converters.Pdf {
    using System;
    using System.Drawing;

    public class PdfImage : XObject {
        public PdfImage() : base("Image") { }

        /// <summary>
        /// Width and Height both read as 0 when absent, so a 0 value means that no size has been
        /// set.
        /// </summary>
        public int Width {
            get {
                PdfInteger width = this["Width"] as PdfInteger;
                if(width != null)
                    return width.Value;
                else
                    return 0;
            }
            set {
                this["Width"] = new PdfInteger(value);
            }
        }

        public int Height {
            get {
                PdfInteger height = this["Height"] as PdfInteger;
                if(height != null)
                    return height.Value;
                else
                    return 0;
            }
            set {
                this["Height"] = new PdfInteger(value);
            }
        }

        /// <summary>
        /// Only a name entry is parsed, through Enum.Parse. Any other entry type, or an absent one,
        /// reads as DeviceCMYK, and a name that matches no ColorSpace member throws
        /// ArgumentException.
        /// </summary>
        public ColorSpace ColorSpace {
            get {
                PdfName colorspace = this["ColorSpace"] as PdfName;
                if(colorspace != null)
                    return (ColorSpace)Enum.Parse(typeof(ColorSpace), colorspace.Name);
                else
                    return ColorSpace.DeviceCMYK;
            }
            set {
                this["ColorSpace"] = new PdfName(value.ToString());
            }
        }

        /// <summary>
        /// The fallback here is 0, unlike FlateDecodeParam, whose fallback for the same key is 8.
        /// </summary>
        public int BitsPerComponent {
            get {
                PdfInteger bits = this["BitsPerComponent"] as PdfInteger;
                if(bits != null)
                    return bits.Value;
                else
                    return 0;
            }
            set {
                this["BitsPerComponent"] = new PdfInteger(value);
            }
        }

        public bool ImageMask {
            get {
                PdfBoolean mask = this["ImageMask"] as PdfBoolean;
                if(mask != null)
                    return mask.Value;
                else
                    return false;
            }
            set {
                this["ImageMask"] = new PdfBoolean(value);
            }
        }

        /// <summary>
        /// Returns null when the entry is absent, with no array created on read.
        /// </summary>
        public PdfArray Decode {
            get { return this["Decode"] as PdfArray; }
            set { this["Decode"] = value; }
        }

        public bool Interpolate {
            get {
                PdfBoolean interpolate = this["Interpolate"] as PdfBoolean;
                if(interpolate != null)
                    return interpolate.Value;
                else
                    return false;
            }
            set {
                this["Interpolate"] = new PdfBoolean(value);
            }
        }

        public PdfStream Metadata {
            get { return this["Metadata"] as PdfStream; }
            set { this["Metadata"] = value; }
        }
    }
}
