/*
 * Reads the registry for the rest of the program, returning false, null or an empty string instead
 * of throwing.
 */
using System;
using Microsoft.Win32;

namespace UC_NET
{
	class RegUtil
	{
		/// <summary>
		/// Accepts a key written as [HKEY_LOCAL_MACHINE\Software\X]. The brackets are trimmed, the
		/// prefix picks the root hive, and the rest, minus its leading backslash, is opened as
		/// Software\X. An unknown root or a missing key ends in false.
		/// </summary>
		public static bool keyExists(string strKeyName)
		{
			char[] charsToTrim = {'[', ']'};
			strKeyName = strKeyName.Trim(charsToTrim);

			RegistryKey key = null;
			string subKey = string.Empty;

			if (strKeyName.StartsWith(@"HKEY_CLASSES_ROOT"))
			{
				key = Registry.ClassesRoot;
				subKey = strKeyName.Substring("HKEY_CLASSES_ROOT".Length);
			}
			else if (strKeyName.StartsWith(@"HKEY_CURRENT_USER"))
			{
				key = Registry.CurrentUser;
				subKey = strKeyName.Substring("HKEY_CURRENT_USER".Length);
			}
			else if (strKeyName.StartsWith(@"HKEY_LOCAL_MACHINE"))
			{
				key = Registry.LocalMachine;
				subKey = strKeyName.Substring("HKEY_LOCAL_MACHINE".Length);
			}
			else if (strKeyName.StartsWith(@"HKEY_USERS"))
			{
				key = Registry.Users;
				subKey = strKeyName.Substring("HKEY_USERS".Length);
			}

			if (key != null)
			{
				if (subKey.StartsWith(@"\")) subKey = subKey.Substring(1);

				try
				{
					RegistryKey rSubKey = key.OpenSubKey(subKey);
					bool ret = rSubKey != null;
					rSubKey.Close();
					return ret;
				}
				catch (Exception ex1)
				{

				}
			}

			return false;
		}
			
		public static string Reg_GetString(Microsoft.Win32.RegistryKey rkey, string subKey, string valName)
		{
			string ret = "";

			object val = Reg_GetValue(rkey, subKey, valName);

			if (val != null) ret = (string)val;
			return ret;
		}

		/// <summary>
		/// Returns null when the subkey or value cannot be read; Reg_GetString turns that null into
		/// an empty string.
		/// </summary>
		public static object Reg_GetValue(Microsoft.Win32.RegistryKey rkey, string subKey, string valName)
		{
			object ret = null;

			try
			{
				Microsoft.Win32.RegistryKey rSubKey = rkey.OpenSubKey(subKey);
				ret = rSubKey.GetValue(valName);
				rSubKey.Close();
			}
			catch (Exception ex1)
			{

			}

			return ret;
		}
	}
}
