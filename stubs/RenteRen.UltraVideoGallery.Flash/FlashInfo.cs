// Stand-in for the video gallery vendor's Flash file reader (RenteRen.UltraVideoGallery.Flash.FlashInfo):
// the stage size of a .swf file, read from its header (plain "FWS" or zlib-compressed "CWS").
// It is built as its own assembly so that the gallery's optional reflection load of the video gallery
// ("RenteRen.UltraVideoGallery") still finds no video gallery.
using System;
using System.IO;
using System.IO.Compression;

namespace RenteRen.UltraVideoGallery.Flash
{
    public class FlashInfo
    {
        public FlashInfo(string path)
        {
            using (FileStream file = File.OpenRead(path))
            {
                byte[] head = new byte[8];
                if (file.Read(head, 0, 8) < 8) throw new InvalidDataException("Not a Flash file: " + path);
                string signature = System.Text.Encoding.ASCII.GetString(head, 0, 3);
                Stream body;
                if (signature == "FWS") body = file;
                else if (signature == "CWS")
                {
                    file.ReadByte(); file.ReadByte(); // the zlib header before the deflate data
                    body = new DeflateStream(file, CompressionMode.Decompress);
                }
                else throw new InvalidDataException("Not a Flash file: " + path);
                ReadFrameSize(body);
            }
        }

        public int Width { get; private set; }
        public int Height { get; private set; }

        /// <summary>The frame RECT: 5 bits give the field size, then Xmin, Xmax, Ymin, Ymax in twips.</summary>
        private void ReadFrameSize(Stream body)
        {
            byte[] rect = new byte[17];
            int read = 0, n;
            while (read < rect.Length && (n = body.Read(rect, read, rect.Length - read)) > 0) read += n;
            int bit = 0;
            Func<int, int> take = count =>
            {
                int value = 0;
                for (int i = 0; i < count; i++, bit++) value = (value << 1) | ((rect[bit / 8] >> (7 - bit % 8)) & 1);
                return value;
            };
            int size = take(5);
            int xMin = take(size), xMax = take(size), yMin = take(size), yMax = take(size);
            Width = (xMax - xMin) / 20;
            Height = (yMax - yMin) / 20;
        }
    }
}
