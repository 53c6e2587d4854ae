/*
 * Wraps one Ogg file's tags and stream properties. The constructor hands the path to LinkToFile,
 * and Save forwards to SaveToFile, while the properties here only read the protected fields.
 * StringToCharArray builds zero-terminated narrow copies of managed strings for the native calls.
 */
namespace SimpleOggTag_dotnet {
    public partial class OggTag {
        protected System.String m_strFilePath;
        protected System.Collections.Specialized.StringDictionary m_dicComments;

        protected System.Double m_dblDuration;
        protected System.Int32 m_lngBitrate;
        protected System.Int32 m_intChannels;
        protected System.Boolean m_blnVBR;

        public OggTag(System.String strFilePath) {
            this.LinkToFile(strFilePath);
        }

        public void Save() {
            this.SaveToFile();
        }

        /// <summary>
        /// Only drops the dictionary reference, so AllTags returns null afterwards while the other
        /// properties keep their values.
        /// </summary>
        public void Dispose() {
            this.m_dicComments = null;
        }

        public System.Double Duration {
            get {
                return this.m_dblDuration;
            }
        }

        public System.Int32 Bitrate {
            get {
                return this.m_lngBitrate;
            }
        }

        public System.Int32 Channels {
            get {
                return this.m_intChannels;
            }
        }

        public System.Boolean VBR {
            // Marshals the flag as a single byte when the getter is called across an interop
            // boundary.
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
            get {
                return this.m_blnVBR;
            }
        }

        /// <summary>
        /// Hands out the live dictionary rather than a copy, so edits made through it change this
        /// object's tags.
        /// </summary>
        public System.Collections.Specialized.StringDictionary AllTags {
            get {
                return m_dicComments;
            }
        }

        protected void ThrowException(System.String strErrorMessage) {
            throw new System.Exception(strErrorMessage);
        }

        /// <summary>
        /// Allocates Length + 1 bytes with Module.@new and keeps only the low byte of each UTF-16
        /// char, so 'é' (0xE9) is stored as -23. The buffer is zero-terminated and released by the
        /// caller.
        /// </summary>
        protected unsafe System.SByte* StringToCharArray(System.String s) {
            System.UInt16 u;
            System.Int32 l = s.Length;
            System.SByte* cStr = (System.SByte*)Module.@new((System.UInt32)(l + 1));
            for (u = 0; u < l; u++) {
                *(cStr + u) = (System.SByte)s[u];
            }
            *(cStr + l) = 0;
            return cStr;
        }
    }
}
