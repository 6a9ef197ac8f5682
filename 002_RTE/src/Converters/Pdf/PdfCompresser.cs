/*
 * Walks every object registered in a PdfDocument and either encodes or decodes each stream found
 * in it, recursing into dictionaries and arrays. The compress and decompress paths are mirror
 * images and differ only in the stream call made at the end. Indirect children are not followed
 * during recursion. Such an object is handled only when it is itself a value in the document's
 * PdfObjects collection, which also stops reference cycles from looping.
 */
namespace RTE.Converters.Pdf
{
    internal class PdfCompresser
    {
        public static void Compress(PdfDocument pdfdoc)
        {
            foreach (PdfObject pdfobj in pdfdoc.PdfObjects.Values)
            {
                CompressObject(pdfobj);
            }
        }

        public static void CompressObject(PdfObject pdfobj)
        {
            // PdfStream is tested inside the dictionary branch, so a stream is handled as a
            // dictionary whose entries are visited first and whose data is encoded afterwards.
            if (pdfobj is PdfDictionary )
            {
                PdfDictionary pdfdic = pdfobj as PdfDictionary;
                foreach (object value in pdfdic.Entries.Values)
                {
                    PdfObject obj = (PdfObject)value;
                    // Indirect values are skipped here because the top-level loop reaches them on
                    // its own.
                    if (!(obj.IsIndirect))
                    {
                        CompressObject(obj);
                    }
                }
                // The stream's own data is encoded only after all of its direct dictionary entries
                // have been processed.
                if (pdfobj is PdfStream)
                {
                    PdfStream pdfstream = pdfobj as PdfStream;
                    pdfstream.EncodeStream();
                }
            }
            else if (pdfobj is PdfArray )
            {
                PdfArray pdfarray = pdfobj as PdfArray;
                foreach (object value in pdfarray.Items)
                {
                    PdfObject obj = (PdfObject)value;
                    // Array items follow the same rule as dictionary entries: only direct values
                    // are processed.
                    if (!(obj.IsIndirect))
                    {
                        CompressObject(obj);
                    }
                }
            }
        }

        public static void DeCompress(PdfDocument pdfdoc)
        {
            foreach (PdfObject pdfobj in pdfdoc.PdfObjects.Values)
            {
                DeCompressObject(pdfobj);
            }
        }

        /// <summary>
        /// Follows the same order as CompressObject, but calls DecodeStream in place of
        /// EncodeStream.
        /// </summary>
        public static void DeCompressObject(PdfObject pdfobj)
        {
            if (pdfobj is PdfDictionary)
            {
                PdfDictionary pdfdic = pdfobj as PdfDictionary;
                foreach (object value in pdfdic.Entries.Values)
                {
                    PdfObject obj = (PdfObject)value;
                    if (!(obj.IsIndirect))
                    {
                        DeCompressObject(obj);
                    }
                }
                if (pdfobj is PdfStream)
                {
                    PdfStream pdfstream = pdfobj as PdfStream;
                    pdfstream.DecodeStream();
                }
            }
            else if (pdfobj is PdfArray)
            {
                PdfArray pdfarray = pdfobj as PdfArray;
                foreach (object value in pdfarray.Items)
                {
                    PdfObject obj = (PdfObject)value;
                    if (!(obj.IsIndirect))
                    {
                        DeCompressObject(obj);
                    }
                }
            }
        }
    }
}
