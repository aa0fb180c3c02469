// Compile-only placeholders (written by the issue-6 helper) until the issue-7 helper writes these types of the
// Vintasoft Imaging SDK stand-in and 003's TelmevioOcr/OcrMode/OcrLanguage. Replace (delete) this file.
#pragma warning disable 67
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;

namespace Vintasoft.Imaging
{
    public class VintasoftImage : IDisposable
    {
        public VintasoftImage(string file) { throw new NotImplementedException(); }
        internal string SourcePdfFile { get; }
        internal int SourcePageIndex { get; }
        public int Width { get; } public int Height { get; } public int BitsPerPixel { get; }
        public Resolution Resolution { get; }
        public Codecs.Decoders.RenderingSettings RenderingSettings { get; set; }
        public ImageSourceInfo SourceInfo { get; }
        public bool LoadingError { get; } public string LoadingErrorString { get; }
        public VintasoftImage GetThumbnail(Size size) { throw new NotImplementedException(); }
        public Bitmap GetAsBitmap() { throw new NotImplementedException(); }
        public void Save(string file, Codecs.Encoders.EncoderBase encoder) { throw new NotImplementedException(); }
        public void Dispose() { }
    }
    public class ImageSourceInfo { public string DecoderName { get; } }
    public struct Resolution
    {
        public Resolution(float horizontal, float vertical) { Horizontal = horizontal; Vertical = vertical; }
        public float Horizontal { get; }
        public float Vertical { get; }
    }
    public class ImageCollection : IEnumerable<VintasoftImage>, IDisposable
    {
        public void Add(string file) { throw new NotImplementedException(); }
        public void Add(Stream stream) { throw new NotImplementedException(); }
        public void Add(VintasoftImage image) { throw new NotImplementedException(); }
        public int Count { get; }
        public VintasoftImage this[int index] { get { throw new NotImplementedException(); } }
        public void RemoveAt(int index) { }
        public void ClearAndDisposeItems() { }
        public void Dispose() { }
        public void SaveSync(string file, Codecs.Encoders.EncoderBase encoder) { }
        public void SaveSync(Stream stream, Codecs.Encoders.EncoderBase encoder) { }
        public void SaveSync(string file) { }
        public void SetRenderingSettings(Codecs.Decoders.RenderingSettings settings) { }
        public IEnumerator<VintasoftImage> GetEnumerator() { throw new NotImplementedException(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
    public static class ImagingGlobalSettings
    {
        public static string ServerName { get; }
        public static void RegisterImaging(string a, string b, string c) { }
        public static void RegisterPdfReader(string a) { }
        public static void RegisterPdfWriter(string a) { }
        public static void RegisterOcr(string a) { }
        public static void RegisterDocCleanup(string a) { }
    }
    public static class ImagingEnvironment
    {
        public static bool IsDebuggingEnabled { get; }
        public static void EnableDebugging(string file) { }
        public static void DisableDebugging() { }
    }
}
namespace Vintasoft.Imaging.Codecs { internal class PendingCodecs { } }
namespace Vintasoft.Imaging.Codecs.Decoders
{
    public class RenderingSettings { public RenderingSettings(float h, float v, InterpolationMode i, SmoothingMode s) { } }
}
namespace Vintasoft.Imaging.Codecs.Encoders
{
    public class ImageSavingEventArgs : EventArgs { public VintasoftImage Image { get; } }
    public abstract class EncoderBase : IDisposable { public string Name { get; } public void Dispose() { } }
    public class PdfEncoderSettings { public bool PdfACompatible { get; set; } public Pdf.PdfImageCompression Compression { get; set; } }
    public class PdfEncoder : EncoderBase
    {
        public PdfEncoder(bool createNewFile, Pdf.PdfImageCompression compression) { }
        public PdfEncoderSettings Settings { get; }
        public event EventHandler<ImageSavingEventArgs> ImageSaving;
    }
    public class TiffEncoderSettings
    {
        public ImageFiles.Tiff.TiffCompression Compression { get; set; }
        public bool UseStrips { get; set; } public bool SaveJpegAsGrayscale { get; set; }
        public int JpegQuality { get; set; } public int RowsPerStrip { get; set; }
    }
    public class TiffEncoder : EncoderBase { public TiffEncoder(bool createNewFile) { } public TiffEncoderSettings Settings { get; } }
    public static class AvailableEncoders { public static EncoderBase CreateEncoder(string file) { throw new NotImplementedException(); } }
}
namespace Vintasoft.Imaging.Codecs.ImageFiles.Tiff
{
    public enum TiffCompression { None, Ccitt4, Jpeg }
    public class TiffPage { public TiffCompression Compression { get; } }
    public class TiffFile : IDisposable
    {
        public TiffFile(string file, bool b) { }
        public IList<TiffPage> Pages { get; }
        public void Dispose() { }
    }
}
namespace Vintasoft.Imaging.ImageProcessing.Info
{
    public class IsImageBlankCommand { public float MaxNoiseLevel { get; set; } public bool Result { get; } public float NoiseLevel { get; } public void ExecuteInPlace(VintasoftImage i) { } }
}
namespace Vintasoft.Imaging.ImageProcessing.Document
{
    public class DeskewCommand { public void ExecuteInPlace(VintasoftImage i) { } }
    public class DespeckleCommand { public void ExecuteInPlace(VintasoftImage i) { } }
    public class AutoTextOrientationCommand { public void ExecuteInPlace(VintasoftImage i) { } }
}
namespace Vintasoft.Imaging.Ocr
{
    public class RegionOfInterest
    {
        public RegionOfInterest(Rectangle r) { } public RegionOfInterest(int x, int y, int w, int h) { }
        public int X { get; } public int Y { get; } public int Width { get; } public int Height { get; }
    }
    public class RecognitionRegion
    {
        public RecognitionRegion(RegionOfInterest r, Telmevio.Imaging.OcrLanguage l) { }
        public RegionOfInterest Region { get; } public Telmevio.Imaging.OcrLanguage Language { get; }
        public Rectangle GetBoundingBox() { throw new NotImplementedException(); }
    }
    public class OcrEngineSettings { public OcrEngineSettings(Telmevio.Imaging.OcrLanguage l) { } }
    public abstract class OcrEngine : IDisposable { public void Dispose() { } }
    public class OcrEngineManager
    {
        public OcrEngineManager(OcrEngine e) { }
        public Results.OcrPage Recognize(VintasoftImage i, OcrEngineSettings s, List<RecognitionRegion> r) { throw new NotImplementedException(); }
    }
}
namespace Vintasoft.Imaging.Ocr.Tesseract
{
    public class TesseractOcrSettings : OcrEngineSettings { public TesseractOcrSettings(Telmevio.Imaging.OcrLanguage l) : base(l) { } }
    public class TesseractOcr : OcrEngine
    {
        public void Init(OcrEngineSettings s) { }
        public RegionOfInterest RecognitionRegion { get; set; }
        public void SetVariable(string n, string v) { }
        public Results.OcrPage Recognize(VintasoftImage i) { throw new NotImplementedException(); }
        public void Shutdown() { }
    }
}
namespace Vintasoft.Imaging.Ocr.Results
{
    public enum OcrObjectType { Text }
    public class OcrObject { public string Text { get; } }
    public class OcrPage
    {
        public OcrObject[] GetObjects(OcrObjectType t) { throw new NotImplementedException(); }
        public OcrObject[] GetObjects(OcrObjectType t, Rectangle r) { throw new NotImplementedException(); }
    }
}
namespace Telmevio.Imaging
{
    public enum OcrLanguage { Deu }
    public enum OcrMode { PdfTextExtraction }
    public class TelmevioOcr
    {
        public OcrLanguage Language { get; set; }
        public Vintasoft.Imaging.Ocr.RecognitionRegion Region { get; set; }
        public string Value { get; set; }
    }
}
