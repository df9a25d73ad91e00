// Stands in for the BP2X server's assembly: the media catalogue, read from Catalogue.xml beside this assembly.
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace RendaTor.Enterprise
{
    internal static class Catalogue
    {
        public static readonly XElement Root = XElement.Load(Path.Combine(
            Path.GetDirectoryName(new Uri(typeof(Catalogue).Assembly.CodeBase).LocalPath), "Catalogue.xml"));

        public static XElement Find(String element, String attribute, String value)
        {
            return Root.Elements(element).FirstOrDefault(e => String.Equals((String)e.Attribute(attribute), value, StringComparison.OrdinalIgnoreCase));
        }
    }

    public class Media
    {
        public enum MediaTypes
        {
            Music = 1,
            Liner = 2,
            PSA = 3,
            Video = 4
        }

        public int Id { get; private set; }
        public String Name { get; private set; }
        public int MediaTypeId { get; private set; }

        private static Media From(XElement e)
        {
            return e == null ? null : new Media { Id = (int)e.Attribute("Id"), Name = (String)e.Attribute("Name"), MediaTypeId = (int)e.Attribute("MediaTypeId") };
        }

        public static Media GetById(int id)
        {
            return From(Catalogue.Find("Media", "Id", id.ToString()));
        }

        public static Media GetByFilename(String filename)
        {
            return From(Catalogue.Find("Media", "Filename", filename));
        }
    }

    public class Song
    {
        public String AlbumName { get; private set; }
        public int PerformerId { get; private set; }

        public static Song GetByMedia(int mediaId)
        {
            XElement e = Catalogue.Find("Song", "MediaId", mediaId.ToString());
            return e == null ? null : new Song { AlbumName = (String)e.Attribute("AlbumName"), PerformerId = (int)e.Attribute("PerformerId") };
        }
    }

    public class Performer
    {
        public String Name { get; private set; }

        public static Performer GetById(int id)
        {
            XElement e = Catalogue.Find("Performer", "Id", id.ToString());
            return e == null ? null : new Performer { Name = (String)e.Attribute("Name") };
        }
    }
}
