// Stand-in for the ID3 reader ck.SimpleID3 (ID3Tag) that ZenviMex.IxneVo's SimpleID3 calls: reads through TagLibSharp.
namespace ck.SimpleID3 {
    public class ID3Tag {
        public bool HasTag;
        public string Album, Artist, Comment, Genre, Title, Track, Year;
        public double Duration;

        public ID3Tag(string path) {
            using (var f = new TagLib.Mpeg.AudioFile(path)) {
                HasTag = (f.TagTypesOnDisk & (TagLib.TagTypes.Id3v1 | TagLib.TagTypes.Id3v2)) != 0;
                TagLib.Tag t = f.Tag;
                Album = t.Album; Artist = t.FirstPerformer; Comment = t.Comment; Genre = t.FirstGenre; Title = t.Title;
                // The track text as stored ("5/10" stays so); an ID3v1 tag holds a number only.
                var v2 = (TagLib.Id3v2.Tag)f.GetTag(TagLib.TagTypes.Id3v2);
                Track = v2 != null ? v2.GetTextAsString("TRCK") : t.Track > 0 ? t.Track.ToString() : null;
                Year = t.Year > 0 ? t.Year.ToString() : null;
                Duration = f.Properties.Duration.TotalSeconds;
            }
        }
    }
}
