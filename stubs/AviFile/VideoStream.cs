// Stand-in for the AVI writer library's VideoStream: writes each Bitmap frame as a bottom-up
// 24-bit DIB '00db' chunk and, when the file is closed, the idx1 index and final header counts.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;

namespace AviFile
{
    public class VideoStream
    {
        private readonly BinaryWriter w;
        private readonly int width, height, rowBytes, frameBytes;
        private readonly uint rate, scale;
        private readonly List<long> offsets = new List<long>(); // of each chunk, from the 'movi' fourcc
        private long moviListSize, moviFourcc, totalFramesAt, lengthAt;
        private bool closed;

        internal VideoStream(BinaryWriter writer, double frameRate, int width, int height)
        {
            w = writer;
            this.width = width;
            this.height = height;
            rowBytes = (width * 3 + 3) & ~3;
            frameBytes = rowBytes * height;
            if (frameRate == Math.Floor(frameRate)) { rate = (uint)frameRate; scale = 1; }
            else { rate = (uint)Math.Round(frameRate * 1000); scale = 1000; }
            WriteHeaders(frameRate);
        }

        public void AddFrame(Bitmap frame)
        {
            if (closed) throw new InvalidOperationException("The stream is closed.");
            if (frame == null) throw new ArgumentNullException("frame");
            using (var bmp = new Bitmap(width, height, PixelFormat.Format24bppRgb))
            {
                using (var g = Graphics.FromImage(bmp))
                    g.DrawImage(frame, new Rectangle(0, 0, width, height), 0, 0, frame.Width, frame.Height, GraphicsUnit.Pixel);
                var data = bmp.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
                try
                {
                    offsets.Add(w.BaseStream.Position - moviFourcc);
                    Fourcc("00db"); w.Write(frameBytes);
                    var row = new byte[rowBytes];
                    for (int y = height - 1; y >= 0; y--) // DIBs are stored bottom-up
                    {
                        System.Runtime.InteropServices.Marshal.Copy(
                            new IntPtr(data.Scan0.ToInt64() + (long)y * data.Stride), row, 0, width * 3);
                        w.Write(row);
                    }
                }
                finally { bmp.UnlockBits(data); }
            }
        }

        // No more frames are taken; the file is completed by AviManager.Close.
        public void Close() { closed = true; }

        internal void Finish()
        {
            closed = true;
            long end = w.BaseStream.Position;
            Patch(moviListSize, (uint)(end - moviListSize - 4));
            w.BaseStream.Position = end;
            Fourcc("idx1"); w.Write(offsets.Count * 16);
            foreach (long offset in offsets)
            {
                Fourcc("00db"); w.Write(0x10); // AVIIF_KEYFRAME
                w.Write((uint)offset); w.Write(frameBytes);
            }
            end = w.BaseStream.Position;
            Patch(4, (uint)(end - 8));
            Patch(totalFramesAt, (uint)offsets.Count);
            Patch(lengthAt, (uint)offsets.Count);
            w.BaseStream.Position = end;
        }

        private void WriteHeaders(double frameRate)
        {
            Fourcc("RIFF"); w.Write(0); Fourcc("AVI ");
            Fourcc("LIST"); w.Write(4 + 8 + 56 + 8 + 4 + 8 + 56 + 8 + 40); Fourcc("hdrl");
            Fourcc("avih"); w.Write(56);
            w.Write((uint)Math.Round(1000000.0 / frameRate)); // dwMicroSecPerFrame
            w.Write((uint)Math.Min(uint.MaxValue, Math.Ceiling(frameBytes * frameRate))); // dwMaxBytesPerSec
            w.Write(0); w.Write(0x10);                         // dwPaddingGranularity, AVIF_HASINDEX
            totalFramesAt = w.BaseStream.Position; w.Write(0); // dwTotalFrames
            w.Write(0); w.Write(1); w.Write(frameBytes);       // dwInitialFrames, dwStreams, dwSuggestedBufferSize
            w.Write(width); w.Write(height); w.Write(new byte[16]);
            Fourcc("LIST"); w.Write(4 + 8 + 56 + 8 + 40); Fourcc("strl");
            Fourcc("strh"); w.Write(56);
            Fourcc("vids"); Fourcc("DIB ");
            w.Write(0); w.Write((short)0); w.Write((short)0); w.Write(0); // dwFlags, wPriority, wLanguage, dwInitialFrames
            w.Write(scale); w.Write(rate); w.Write(0);                    // dwScale, dwRate, dwStart
            lengthAt = w.BaseStream.Position; w.Write(0);                 // dwLength
            w.Write(frameBytes); w.Write(-1); w.Write(0);                 // dwSuggestedBufferSize, dwQuality, dwSampleSize
            w.Write((short)0); w.Write((short)0); w.Write((short)width); w.Write((short)height); // rcFrame
            Fourcc("strf"); w.Write(40);
            w.Write(40); w.Write(width); w.Write(height);                 // BITMAPINFOHEADER; height > 0: bottom-up
            w.Write((short)1); w.Write((short)24); w.Write(0);            // biPlanes, biBitCount, BI_RGB
            w.Write(frameBytes); w.Write(0); w.Write(0); w.Write(0); w.Write(0);
            Fourcc("LIST"); moviListSize = w.BaseStream.Position; w.Write(0);
            moviFourcc = w.BaseStream.Position; Fourcc("movi");
        }

        // An AVI with no stream, for a manager closed before any stream was added.
        internal static void WriteEmptyFile(BinaryWriter w)
        {
            Fourcc(w, "RIFF"); w.Write(4 + 8 + 4 + 8 + 56 + 12 + 8); Fourcc(w, "AVI ");
            Fourcc(w, "LIST"); w.Write(4 + 8 + 56); Fourcc(w, "hdrl");
            Fourcc(w, "avih"); w.Write(56); w.Write(new byte[56]);
            Fourcc(w, "LIST"); w.Write(4); Fourcc(w, "movi");
            Fourcc(w, "idx1"); w.Write(0);
        }

        private void Patch(long at, uint value)
        {
            w.BaseStream.Position = at;
            w.Write(value);
        }

        private void Fourcc(string code) { Fourcc(w, code); }
        private static void Fourcc(BinaryWriter w, string code) { w.Write(Encoding.ASCII.GetBytes(code)); }
    }
}
