// Stand-in for the old .NET port of metadata-extractor (namespaces com.drew.*) that the photo gallery
// reads EXIF with: its JPEG reader and its directory/tag iterators, handing on to the served
// MetadataExtractor package.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

namespace com.drew.metadata
{
    public class MetadataException : Exception
    {
        public MetadataException(string message, Exception inner) : base(message, inner) { }
    }

    /// <summary>The metadata of one image: its directories (Exif IFD0, Exif SubIFD, GPS, ...).</summary>
    public class Metadata
    {
        private readonly List<Directory> directories = new List<Directory>();

        internal Metadata(IEnumerable<MetadataExtractor.Directory> source)
        {
            foreach (MetadataExtractor.Directory d in source) directories.Add(new Directory(d));
        }

        public IEnumerator GetDirectoryIterator() { return directories.GetEnumerator(); }
    }

    public class Directory
    {
        private readonly List<Tag> tags = new List<Tag>();

        internal Directory(MetadataExtractor.Directory source)
        {
            foreach (MetadataExtractor.Tag t in source.Tags) tags.Add(new Tag(t));
        }

        public IEnumerator GetTagIterator() { return tags.GetEnumerator(); }
    }

    public class Tag
    {
        private readonly MetadataExtractor.Tag source;

        internal Tag(MetadataExtractor.Tag source) { this.source = source; }

        public string GetTagName() { return source.Name; }

        /// <summary>The tag's value in words; a value that can't be described raises MetadataException.</summary>
        public string GetDescription()
        {
            string description;
            try { description = source.Description; }
            catch (Exception ex) { throw new MetadataException("The tag " + source.Name + " can't be described", ex); }
            if (description == null) throw new MetadataException("The tag " + source.Name + " has no description", null);
            // a GPS latitude or longitude is read as the numbers between single separators (degrees, minutes, seconds),
            // unsigned as the old library gave them (MetadataExtractor signs them; the Ref tag tells the side)
            if (source.DirectoryName == "GPS" && (source.Type == 2 || source.Type == 4)) description = description.Replace(" ", "").TrimStart('-');
            return description;
        }
    }
}

namespace com.drew.imaging.jpg
{
    public class JpegProcessingException : com.drew.metadata.MetadataException
    {
        public JpegProcessingException(string message, Exception inner) : base(message, inner) { }
    }

    public static class JpegMetadataReader
    {
        /// <summary>
        /// MetadataExtractor adds the code pages of System.Text.Encoding.CodePages, whose build for .NET Framework
        /// asks Windows for the default code page; on Mono that fails (and with it SharpZipLib, which asks for it
        /// when a zip is read). Asked first, this keeps the platform's default code page.
        /// </summary>
        private class PlatformDefault : System.Text.EncodingProvider
        {
            private readonly System.Text.Encoding platform = System.Text.Encoding.GetEncoding(0);
            public override System.Text.Encoding GetEncoding(int codepage) { return codepage == 0 ? platform : null; }
            public override System.Text.Encoding GetEncoding(string name) { return null; }
        }

        static JpegMetadataReader() { System.Text.Encoding.RegisterProvider(new PlatformDefault()); }

        public static com.drew.metadata.Metadata ReadMetadata(Stream stream)
        {
            try { return new com.drew.metadata.Metadata(MetadataExtractor.Formats.Jpeg.JpegMetadataReader.ReadMetadata(stream)); }
            catch (MetadataExtractor.ImageProcessingException ex) { throw new JpegProcessingException(ex.Message, ex); }
        }

        public static com.drew.metadata.Metadata ReadMetadata(FileInfo file)
        {
            using (FileStream stream = file.OpenRead()) return ReadMetadata(stream);
        }
    }
}
