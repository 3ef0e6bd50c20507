// Stand-in for the AVI writer library's AviManager: creates an uncompressed AVI 1.0 RIFF file
// (hdrl/avih, strl/strh/strf, movi with 00db chunks, idx1) holding one video stream.
using System;
using System.Drawing;
using System.IO;

namespace AviFile
{
    public class AviManager
    {
        private readonly FileStream file;
        private readonly BinaryWriter w;
        private VideoStream stream;
        private bool closed;

        // open=True (appending to an existing file) is not supported: the callers only create files.
        public AviManager(string fileName, bool open)
        {
            if (open) throw new NotSupportedException("Opening an existing AVI file is not supported.");
            file = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite);
            w = new BinaryWriter(file);
        }

        // The first frame sets the stream's size and is written as its first frame. The file is
        // always uncompressed (24-bit DIB), so compress only chooses nothing here.
        public VideoStream AddVideoStream(bool compress, double frameRate, Bitmap firstFrame)
        {
            if (closed) throw new ObjectDisposedException("AviManager");
            if (stream != null) throw new InvalidOperationException("Only one video stream is supported.");
            if (firstFrame == null) throw new ArgumentNullException("firstFrame");
            if (frameRate <= 0) throw new ArgumentOutOfRangeException("frameRate");
            stream = new VideoStream(w, frameRate, firstFrame.Width, firstFrame.Height);
            stream.AddFrame(firstFrame);
            return stream;
        }

        public void Close()
        {
            if (closed) return;
            closed = true;
            if (stream == null)
                VideoStream.WriteEmptyFile(w);
            else
                stream.Finish();
            w.Flush();
            file.Dispose();
        }
    }
}
