using System;
using System.IO;

namespace InTheHand.Notepad
{
	/// <summary>
	/// Maps a device path ("\My Documents\...") to the folder on this machine that the setting
	/// DEVICE_ROOT names (default: the current folder), where the document list finds the files.
	/// </summary>
	internal static class DevicePath
	{
		internal static string Map(string path)
		{
			string root = Environment.GetEnvironmentVariable("DEVICE_ROOT");
			return Path.Combine(string.IsNullOrEmpty(root) ? "." : root, path.TrimStart('\\').Replace('\\', '/'));
		}
	}
}
