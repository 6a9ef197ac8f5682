/*
 * Round-trip tests for the project's compressors (gzip, raw deflate, zlib, LZW, ASCII85, Huffman,
 * run-length) over one shared sample buffer. Most tests also check each format against the .NET
 * `GZipStream` or `DeflateStream`. Those checks run both ways, so the project and the framework
 * can each read what the other writes.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;
using RTE.Converters.CodeLib;
using RTE.Converters.CodeLib.Compress;
using RTE.Impl;
using Xceed.Compression.Formats;
using Xunit;
using XLevel = Xceed.Compression.CompressionLevel;

public class CompressionTests
{
	// Text with repeats and umlauts, then bytes that do not compress, longer than the 32 KB
	// window and the 16 K symbol buffer, so that matches, dynamic, static and stored blocks occur.
	static readonly byte[] Data = MakeData();

	/// <summary>
	/// Each line is ASCII text with two-byte UTF-8 umlauts, then the random tail is appended.
	/// </summary>
	static byte[] MakeData()
	{
		MemoryStream ms = new MemoryStream();
		for (int i = 0; i < 400; i++)
		{
			byte[] line = Encoding.UTF8.GetBytes("Zeile " + i + ": Schüler wählen Berufe, Firmen bieten Plätze an. ");
			ms.Write(line, 0, line.Length);
		}
		byte[] noise = new byte[20000];
		// The fixed seed makes the noise, and so every compressed result, the same on every run.
		new Random(7).NextBytes(noise);
		ms.Write(noise, 0, noise.Length);
		return ms.ToArray();
	}

	static byte[] Run(Stream s)
	{
		MemoryStream result = new MemoryStream();
		// The source stream is disposed once it has been fully copied.
		using (s) s.CopyTo(result);
		return result.ToArray();
	}

	static byte[] Write(Func<Stream, Stream> wrap, byte[] data)
	{
		MemoryStream result = new MemoryStream();
		// Disposing the wrapper before `ToArray` makes the compressor write its final block and
		// trailer. `MemoryStream.ToArray` still works after the stream has been closed.
		using (Stream s = wrap(result)) s.Write(data, 0, data.Length);
		return result.ToArray();
	}

	[Fact]
	public void GZip_round_trips_and_agrees_with_GZipStream()
	{
		byte[] zipped = GZip.Zip(Data);
		Assert.Equal(Data, GZip.Unzip(zipped));
		Assert.Equal(Data, Run(new GZipStream(new MemoryStream(zipped), CompressionMode.Decompress)));
		// .NET's own compressor output must be readable by `GZip.Unzip` too.
		Assert.Equal(Data, GZip.Unzip(Write(s => new GZipStream(s, CompressionMode.Compress), Data)));
	}

	[Fact]
	public void GZip_Unzip_hands_back_data_whose_checksum_fails()
	{
		byte[] zipped = GZip.Zip(Data);
		// A gzip member ends with an 8-byte trailer of CRC-32 then input size, so this flips one
		// bit of the CRC. `Unzip` must then return the very same array instance instead of
		// throwing.
		zipped[zipped.Length - 8] ^= 1;
		Assert.Same(zipped, GZip.Unzip(zipped));
	}

	[Theory]
	[InlineData(XLevel.None)]
	[InlineData(XLevel.Lowest)]
	[InlineData(XLevel.Normal)]
	[InlineData(XLevel.Highest)]
	public void Deflate_and_zlib_streams_round_trip_and_agree_with_DeflateStream(XLevel level)
	{
		byte[] raw = XceedCompressedStreamEx.Compress(Data, Xceed.Compression.CompressionMethod.Deflated, level);
		Assert.Equal(Data, XceedCompressedStreamEx.Decompress(raw));
		Assert.Equal(Data, Run(new DeflateStream(new MemoryStream(raw), CompressionMode.Decompress)));
		Assert.Equal(Data, XceedCompressedStreamEx.Decompress(Write(s => new DeflateStream(s, CompressionMode.Compress), Data)));

		byte[] zlib = ZLibCompressedStream.Compress(Data, 0, Data.Length, Xceed.Compression.CompressionMethod.Deflated, level);
		Assert.Equal(Data, ZLibCompressedStream.Decompress(zlib, 0, zlib.Length));
		// A zlib stream is a 2-byte header, raw deflate data, then a 4-byte Adler-32. Skipping 2
		// bytes and taking `Length - 6` leaves plain deflate for `DeflateStream`.
		Assert.Equal(Data, Run(new DeflateStream(new MemoryStream(zlib, 2, zlib.Length - 6), CompressionMode.Decompress)));
	}

	[Theory]
	[InlineData("Deflate")]
	[InlineData("Zlib")]
	[InlineData("Lzw")]
	[InlineData("ASCII85")]
	public void CodeLib_compressors_round_trip(string method)
	{
		byte[] data = new byte[12000];
		Array.Copy(Data, data, 10000); // text, then 2000 noise bytes
		Array.Copy(Data, Data.Length - 2000, data, 10000, 2000);
		MemoryStream packed = new MemoryStream(), unpacked = new MemoryStream();
		switch (method)
		{
			case "Deflate":
				Deflate.Compress(new MemoryStream(data), packed);
				Assert.Equal(data, Run(new DeflateStream(new MemoryStream(packed.ToArray()), CompressionMode.Decompress)));
				Deflate.Decompress(new MemoryStream(packed.ToArray()), unpacked);
				break;
			case "Zlib":
				Zlib.Compress(new MemoryStream(data), packed, RTE.Converters.CodeLib.Compress.CompressionMethod.Deflate, CompressionOption.Normal);
				unpacked.Write(Zlib.Decode(new MemoryStream(packed.ToArray())), 0, data.Length);
				break;
			case "Lzw":
				// The nine expected bytes are a fixed reference encoding, which pins down the code
				// width and bit order.
				MemoryStream sample = new MemoryStream(); // the example of the PDF reference, 3.3.3
				Lzw.Encode(new MemoryStream(Encoding.ASCII.GetBytes("-----A---B")), sample);
				Assert.Equal(new byte[] { 0x80, 0x0B, 0x60, 0x50, 0x22, 0x0C, 0x0C, 0x85, 0x01 }, sample.ToArray());
				Lzw.Encode(new MemoryStream(data), packed);
				Lzw.Decode(new MemoryStream(packed.ToArray()), unpacked);
				break;
			case "ASCII85":
				string text = ASCII85.Encode(data);
				// ASCII85 digits run from '!' to 'u'. 'z' stands for four zero bytes and '~' only
				// starts the end marker, so anything else above 'u' is invalid.
				Assert.DoesNotContain(text, c => c > 'u' && c != 'z' && c != '~');
				unpacked.Write(ASCII85.Decode(text), 0, data.Length);
				break;
		}
		Assert.Equal(data, unpacked.ToArray());
	}

	[Fact]
	public void Huffman_codes_and_run_lengths_round_trip()
	{
		MultiSetInt weights = new MultiSetInt();
		foreach (byte b in Data) weights.Add(b);
		// 15 is the longest code length DEFLATE allows.
		HuffmanTree tree = HuffmanTree.FromSymbolWeights(weights, 15);
		MemoryStream ms = new MemoryStream();
		BitStream bits = new BitStream(ms);
		foreach (byte b in Data) tree.WriteSymbol(bits, b);
		bits.Flush();
		Assert.True(ms.Length < Data.Length);
		ms.Position = 0;
		bits = new BitStream(ms);
		// The decoder gets only the code lengths, so the test relies on the lengths alone deciding
		// every code.
		HuffmanTree reader = HuffmanTree.FromCodeLengths(tree.CodeLengths);
		foreach (byte b in Data) Assert.Equal(b, reader.ReadSymbol(bits));

		MemoryStream expanded = new MemoryStream();
		// Each `Pair` holds the byte value in `Left` and its repeat count in `Right`. For example,
		// `{1,1,1,0,2,2}` expands from runs (1,3), (0,1), (2,2).
		foreach (Pair run in RunLengthEncoding.Analyze(new byte[] { 1, 1, 1, 0, 2, 2 }))
			for (int i = 0; i < (int)run.Right; i++) expanded.WriteByte((byte)run.Left);
		Assert.Equal(new byte[] { 1, 1, 1, 0, 2, 2 }, expanded.ToArray());
	}
}
