// Stand-in for the Windows Mobile helper programs UC_NET starts; it acts by the name it is
// started under. FS_TaskMgr: "<file> /silent" imports a .reg or .rgu file into the registry,
// "/regxpkey <file> <key>" exports a key to a .reg file, "/apps" shows nothing. PPCPimBackup,
// wceload and certinstaller are device programs: they end with 0 when the file they are given
// exists, else 1.
using System;
using System.IO;
using System.Reflection;
using System.Text;
using Microsoft.Win32;

static class DeviceHelpers
{
    static int Main(string[] args)
    {
        string name = Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly().Location);
        try
        {
            if (!name.Equals("FS_TaskMgr", StringComparison.OrdinalIgnoreCase))
            {
                // On a device wceload installs the .cab it is given, but nothing is installed or
                // read here: the exit code rests only on whether an argument, with its quotes
                // trimmed, names a file that exists.
                foreach (string arg in args)
                    if (File.Exists(arg.Trim('"')))
                        return 0;
                return 1;
            }
            if (args.Length > 0 && args[0] == "/apps")
                return 0;
            if (args.Length >= 3 && args[0] == "/regxpkey")
            {
                Export(args[1], string.Join(" ", args, 2, args.Length - 2));
                return 0;
            }
            if (args.Length >= 2 && args[args.Length - 1] == "/silent")
            {
                Import(string.Join(" ", args, 0, args.Length - 1).Trim('"'));
                return 0;
            }
            Console.Error.WriteLine(name + ": unknown arguments " + string.Join(" ", args));
            return 2;
        }
        catch (Exception e)
        {
            Console.Error.WriteLine(name + ": " + e.Message);
            return 1;
        }
    }

    static RegistryKey Root(string path, out string subKey)
    {
        int split = path.IndexOf('\\');
        string root = split < 0 ? path : path.Substring(0, split);
        subKey = split < 0 ? "" : path.Substring(split + 1);
        switch (root.ToUpperInvariant())
        {
            case "HKEY_LOCAL_MACHINE": case "HKLM": return Registry.LocalMachine;
            case "HKEY_CURRENT_USER": case "HKCU": return Registry.CurrentUser;
            case "HKEY_CLASSES_ROOT": case "HKCR": return Registry.ClassesRoot;
            case "HKEY_USERS": case "HKU": return Registry.Users;
        }
        throw new ArgumentException("unknown registry root " + root);
    }

    /// <summary>
    /// A .reg (or Unicode .rgu) file: [key], [-key], "name"="text", "name"=dword:..., hex:, hex(2):,
    /// hex(7):, "name"=- and @ for the default value.
    /// </summary>
    static void Import(string file)
    {
        RegistryKey key = null;
        string pending = "", sub;
        foreach (string raw in File.ReadAllLines(file))
        {
            string line = pending + raw.Trim();
            pending = "";
            if (line.EndsWith("\\") && line.Contains("=hex"))
            {
                pending = line.TrimEnd('\\');
                continue;
            }
            if (line.StartsWith("[-") && line.EndsWith("]"))
            {
                if (key != null)
                    key.Close();
                key = null;
                Root(line.Substring(2, line.Length - 3), out sub).DeleteSubKeyTree(sub, false);
            }
            else if (line.StartsWith("[") && line.EndsWith("]"))
            {
                if (key != null)
                    key.Close();
                key = Root(line.Substring(1, line.Length - 2), out sub).CreateSubKey(sub);
            }
            else if (key != null && (line.StartsWith("\"") || line.StartsWith("@=")))
                SetValue(key, line);
        }
        if (key != null)
            key.Close();
    }

    static void SetValue(RegistryKey key, string line)
    {
        string name = "";
        int at = 1;
        if (line[0] == '"')
        {
            StringBuilder builder = new StringBuilder();
            for (at = 1; line[at] != '"'; at++)
                builder.Append(line[at] == '\\' ? line[++at] : line[at]);
            name = builder.ToString();
            at += 2;
        }
        else
            at = 2;
        string data = line.Substring(at);
        if (data == "-")
            key.DeleteValue(name, false);
        else if (data.StartsWith("\""))
            key.SetValue(name, Unquote(data), RegistryValueKind.String);
        else if (data.StartsWith("dword:"))
            key.SetValue(name, unchecked((int)Convert.ToUInt32(data.Substring(6), 16)), RegistryValueKind.DWord);
        else
        {
            int colon = data.IndexOf(':');
            string kind = data.Substring(0, colon);
            string[] hex = data.Substring(colon + 1).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            byte[] bytes = new byte[hex.Length];
            for (int i = 0; i < hex.Length; i++)
                bytes[i] = Convert.ToByte(hex[i].Trim(), 16);
            if (kind == "hex(7)")
                key.SetValue(name, Encoding.Unicode.GetString(bytes).TrimEnd('\0').Split('\0'), RegistryValueKind.MultiString);
            else if (kind == "hex(2)")
                key.SetValue(name, Encoding.Unicode.GetString(bytes).TrimEnd('\0'), RegistryValueKind.ExpandString);
            else
                key.SetValue(name, bytes, RegistryValueKind.Binary);
        }
    }

    static string Unquote(string quoted)
    {
        StringBuilder builder = new StringBuilder();
        for (int i = 1; i < quoted.Length - 1; i++)
            builder.Append(quoted[i] == '\\' ? quoted[++i] : quoted[i]);
        return builder.ToString();
    }

    static string Quote(string text)
    {
        return "\"" + text.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
    }

    static void Export(string file, string path)
    {
        string sub;
        RegistryKey key = Root(path, out sub).OpenSubKey(sub);
        if (key == null)
            throw new ArgumentException("no registry key " + path);
        StringBuilder text = new StringBuilder("REGEDIT4\r\n");
        Write(text, key, path);
        File.WriteAllText(file, text.ToString());
    }

    static void Write(StringBuilder text, RegistryKey key, string path)
    {
        text.Append("\r\n[" + path + "]\r\n");
        foreach (string name in key.GetValueNames())
        {
            object value = key.GetValue(name, null, RegistryValueOptions.DoNotExpandEnvironmentNames);
            text.Append(name == "" ? "@" : Quote(name)).Append('=');
            switch (key.GetValueKind(name))
            {
                case RegistryValueKind.DWord: text.AppendFormat("dword:{0:x8}", (int)value); break;
                case RegistryValueKind.MultiString: text.Append("hex(7):" + Hex(Encoding.Unicode.GetBytes(string.Join("\0", (string[])value) + "\0\0"))); break;
                case RegistryValueKind.ExpandString: text.Append("hex(2):" + Hex(Encoding.Unicode.GetBytes(value + "\0"))); break;
                case RegistryValueKind.Binary: text.Append("hex:" + Hex((byte[])value)); break;
                default: text.Append(Quote(value.ToString())); break;
            }
            text.Append("\r\n");
        }
        foreach (string name in key.GetSubKeyNames())
            using (RegistryKey child = key.OpenSubKey(name))
                Write(text, child, path + "\\" + name);
    }

    static string Hex(byte[] bytes)
    {
        string[] hex = new string[bytes.Length];
        for (int i = 0; i < bytes.Length; i++)
            hex[i] = bytes[i].ToString("x2");
        return string.Join(",", hex);
    }
}
