/*
 * Loads an Ogg file's Vorbis comments into a key-value dictionary, along with its duration,
 * channel count, nominal bitrate and a VBR flag, and writes that dictionary back. LinkToFile must
 * run first, since it sets the path and the dictionary that SaveToFile and the tag properties
 * depend on. Saving deletes fields missing from the dictionary and rewrites only the fields whose
 * values changed.
 */
namespace SimpleOggTag_dotnet {
    // Reads and writes the Vorbis comments through TagLibSharp.
    public partial class OggTag {
        protected void LinkToFile(System.String strFilePath) {
            this.m_strFilePath = strFilePath;
            TagLib.Ogg.File f = null;
            try {
                f = new TagLib.Ogg.File(strFilePath);
            } catch (System.Exception e) {
                this.ThrowException(e.Message);
            }
            this.m_dicComments = new System.Collections.Specialized.StringDictionary();
            TagLib.Ogg.XiphComment x = (TagLib.Ogg.XiphComment)f.GetTag(TagLib.TagTypes.Xiph);
            if (x != null) {
                // Only the first value of each field is kept. StringDictionary lowercases its
                // keys, so the properties below find a field whatever case the file uses.
                foreach (System.String k in x) {
                    this.m_dicComments[k] = x.GetFirstField(k);
                }
            }
            this.m_dblDuration = f.Properties.Duration.TotalSeconds;
            this.m_intChannels = f.Properties.AudioChannels;
            // The identification header follows the 28-byte first page header: maximum, nominal
            // and minimum bitrate at file offsets 44, 48 and 52.
            f.Mode = TagLib.File.AccessMode.Read;
            f.Seek(44);
            TagLib.ByteVector b = f.ReadBlock(12);
            // ToInt(false) reads the four bytes little-endian, and the nominal bitrate is taken as
            // the file's bitrate.
            this.m_lngBitrate = b.Mid(4, 4).ToInt(false);
            // The file counts as VBR when the maximum or the minimum differs from the nominal
            // bitrate.
            this.m_blnVBR = b.Mid(0, 4) != b.Mid(4, 4) || b.Mid(8, 4) != b.Mid(4, 4);
            f.Dispose();
        }

        protected void SaveToFile() {
            try {
                TagLib.Ogg.File f = new TagLib.Ogg.File(this.m_strFilePath);
                TagLib.Ogg.XiphComment x = (TagLib.Ogg.XiphComment)f.GetTag(TagLib.TagTypes.Xiph, true);
                // The field names are copied to an array first because fields are removed inside
                // the loop.
                foreach (System.String k in System.Linq.Enumerable.ToArray(x)) {
                    if (!this.m_dicComments.ContainsKey(k)) x.RemoveField(k);
                }
                foreach (System.Collections.DictionaryEntry e in this.m_dicComments) {
                    // Keys come back lowercase from the dictionary, so they are uppercased to
                    // write the usual field names. Only changed values are written, and SetField
                    // replaces every value of that field.
                    if (x.GetFirstField((System.String)e.Key) != (System.String)e.Value) x.SetField(((System.String)e.Key).ToUpperInvariant(), (System.String)e.Value);
                }
                f.Save();
                f.Dispose();
            } catch (System.Exception e) {
                this.ThrowException(e.Message);
            }
        }

        public System.Boolean HasTag { get { return this.m_dicComments.Count > 0; } }
        /// <summary>
        /// A field the file lacks gives null.
        /// </summary>
        public System.String Title { get { return this.m_dicComments["title"]; } }
        public System.String Artist { get { return this.m_dicComments["artist"]; } }
        public System.String Album { get { return this.m_dicComments["album"]; } }
        public System.String Comment { get { return this.m_dicComments["comment"]; } }
        public System.String Genre { get { return this.m_dicComments["genre"]; } }
        public System.String Track { get { return this.m_dicComments["tracknumber"]; } }
        public System.String Year { get { return this.m_dicComments["date"]; } }
    }
}
