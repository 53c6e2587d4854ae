// Stand-in for the DynaZip zip component (CDZipNET.CDZipNET), with the members the program calls.
// Setting ActionDZ = DZ_ZIP writes ZIPFile at once from ItemList with SharpZipLib.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using ICSharpCode.SharpZipLib.Zip;

namespace CDZipNET
{
    public enum DZACTION { DZ_ZIP }

    public enum ZIPRESPONSE { ZR_OK, ZR_CANCEL, ZR_ERROR }

    public delegate void ZipMajorStatusEventHandler(string ItemName, int Percent, ref int bCancel);

    public class CDZipNET
    {
        /// <summary>Raised at the start of each item and as its bytes go in, when MajorStatusFlag is set;
        /// Percent covers the whole job. A nonzero bCancel stops the job and removes the partial zip.</summary>
        public event ZipMajorStatusEventHandler ZipMajorStatus;

        public string ZIPFile { get; set; } = "";
        /// <summary>Paths separated by spaces; a path holding spaces is in double quotes.</summary>
        public string ItemList { get; set; } = "";
        public int CompressionFactor { get; set; } = 6;
        public string Comment { get; set; } = "";
        public bool AddCommentFlag { get; set; }
        public bool MajorStatusFlag { get; set; }
        /// <summary>Items go in under their bare file names.</summary>
        public bool NoDirectoryNamesFlag { get; set; }
        // Set by the caller; here the job always runs in the foreground, quietly, on the listed files only.
        public bool BackgroundProcessFlag { get; set; }
        public bool RenameCallbackFlag { get; set; }
        public bool NoDirectoryEntriesFlag { get; set; }
        public bool RecurseFlag { get; set; }
        public bool QuietFlag { get; set; }
        public bool AllQuiet { get; set; }
        public ZIPRESPONSE ErrorCode { get; private set; }

        private DZACTION _action;
        public DZACTION ActionDZ
        {
            get { return _action; }
            set { _action = value; Zip(); }
        }

        private void Zip()
        {
            var items = new List<string>();
            foreach (Match m in Regex.Matches(ItemList, "\"([^\"]*)\"|(\\S+)"))
                items.Add(m.Groups[1].Success ? m.Groups[1].Value : m.Groups[2].Value);
            ErrorCode = ZIPRESPONSE.ZR_OK;
            try
            {
                long total = 0, done = 0;
                foreach (string item in items) total += new FileInfo(item).Length;
                var buffer = new byte[81920];
                using (var zip = new ZipOutputStream(File.Create(ZIPFile)))
                {
                    zip.SetLevel(CompressionFactor);
                    if (AddCommentFlag) zip.SetComment(Comment);
                    foreach (string item in items)
                    {
                        var info = new FileInfo(item);
                        string name = NoDirectoryNamesFlag ? info.Name : ZipEntry.CleanName(item);
                        zip.PutNextEntry(new ZipEntry(name) { DateTime = info.LastWriteTime, Size = info.Length });
                        if (Cancelled(item, done, total)) break;
                        using (var source = info.OpenRead())
                        {
                            int n;
                            while ((n = source.Read(buffer, 0, buffer.Length)) > 0)
                            {
                                zip.Write(buffer, 0, n);
                                done += n;
                                if (Cancelled(item, done, total)) break;
                            }
                        }
                        if (ErrorCode != ZIPRESPONSE.ZR_OK) break;
                    }
                }
            }
            catch (Exception)
            {
                ErrorCode = ZIPRESPONSE.ZR_ERROR;
            }
            if (ErrorCode != ZIPRESPONSE.ZR_OK && File.Exists(ZIPFile)) File.Delete(ZIPFile);
        }

        private bool Cancelled(string item, long done, long total)
        {
            int cancel = 0;
            if (MajorStatusFlag && ZipMajorStatus != null)
                ZipMajorStatus(item, total == 0 ? 100 : (int)(done * 100 / total), ref cancel);
            if (cancel != 0) ErrorCode = ZIPRESPONSE.ZR_CANCEL;
            return cancel != 0;
        }
    }
}
