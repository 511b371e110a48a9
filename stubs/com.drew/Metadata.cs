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
