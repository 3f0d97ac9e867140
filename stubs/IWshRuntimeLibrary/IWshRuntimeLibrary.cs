// Stand-in for the Windows Script Host COM interop (IWshRuntimeLibrary), which can't be had here:
// only the members that Concord's window calls. CreateShortcut reads an existing shortcut (.lnk) file
// itself, in the Shell Link binary format, instead of asking the Windows shell.
using System;
using System.IO;
using System.Text;

namespace IWshRuntimeLibrary
{
    public interface IWshShell
    {
        object CreateShortcut(string PathLink);
    }

    public interface IWshShortcut
    {
        string FullName { get; }

        string TargetPath { get; }
    }

    public class WshShellClass : IWshShell
    {
        public object CreateShortcut(string PathLink)
        {
            return new WshShortcut(PathLink);
        }
    }

    public class WshShortcut : IWshShortcut
    {
        private const int HasIdList = 0x1, HasLinkInfo = 0x2, HasName = 0x4, HasRelativePath = 0x8, IsUnicode = 0x80;

        public WshShortcut(string path)
        {
            FullName = Path.GetFullPath(path);
            TargetPath = string.Empty;
            if (File.Exists(path))
            {
                TargetPath = ReadTarget(File.ReadAllBytes(path), Path.GetDirectoryName(FullName));
            }
        }

        public string FullName { get; private set; }

        public string TargetPath { get; private set; }

        // Header (0x4C bytes, flags at 0x14), optional item id list, optional LinkInfo with the
        // local base path or network share plus the common path suffix, then the string data
        // (name, relative path, ...). A shortcut without LinkInfo resolves its relative path.
        private static string ReadTarget(byte[] data, string linkFolder)
        {
            if (data.Length < 0x4C || BitConverter.ToInt32(data, 0) != 0x4C)
            {
                return string.Empty;
            }
            int flags = BitConverter.ToInt32(data, 0x14);
            int position = 0x4C;
            if ((flags & HasIdList) != 0)
            {
                position += 2 + BitConverter.ToUInt16(data, position);
            }
            string target = string.Empty;
            if ((flags & HasLinkInfo) != 0)
            {
                int info = position;
                int infoFlags = BitConverter.ToInt32(data, info + 8);
                string suffix = ReadAnsi(data, info + BitConverter.ToInt32(data, info + 24));
                if ((infoFlags & 0x1) != 0)
                {
                    target = ReadAnsi(data, info + BitConverter.ToInt32(data, info + 16)) + suffix;
                }
                else if ((infoFlags & 0x2) != 0)
                {
                    int network = info + BitConverter.ToInt32(data, info + 20);
                    target = ReadAnsi(data, network + BitConverter.ToInt32(data, network + 8)) + "\\" + suffix;
                }
                position += BitConverter.ToInt32(data, info);
            }
            if (target.Length == 0 && (flags & HasRelativePath) != 0)
            {
                bool unicode = (flags & IsUnicode) != 0;
                if ((flags & HasName) != 0)
                {
                    position += 2 + BitConverter.ToUInt16(data, position) * (unicode ? 2 : 1);
                }
                int count = BitConverter.ToUInt16(data, position);
                string relative = unicode ? Encoding.Unicode.GetString(data, position + 2, count * 2) : Encoding.GetEncoding(28591).GetString(data, position + 2, count);
                target = Path.GetFullPath(Path.Combine(linkFolder, relative.Replace('\\', Path.DirectorySeparatorChar)));
            }
            return target;
        }

        private static string ReadAnsi(byte[] data, int offset)
        {
            int end = Array.IndexOf(data, (byte)0, offset);
            return Encoding.GetEncoding(28591).GetString(data, offset, (end < 0 ? data.Length : end) - offset);
        }
    }
}
