/*
 * Holds application-wide state and path helpers: a fatal-error flag, a project dirty flag that
 * raises an event when it changes, and per-version working folders under AppData, My Documents and
 * the system temp path, each created if it is missing. Folder names come from MajorVersion, which
 * is the major.minor.build part of the product version. IsDev, detected from a startup folder
 * named "debug" or "release", switches them to a shared "BEopt_devel" folder. TitlebarName builds
 * the window title from the project file, the dirty state, the dev and local flags and the app
 * type. IsLocal must be set before StartupPath is first read, because StartupPath caches its first
 * result.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public static class ApplicationInfo
    {
        public static bool FatalErrorOccurred = false;

        private static bool _isProjectDirty = false;
        public static bool IsProjectDirty
        {
            get { return _isProjectDirty; }
            set {
                // The old value is kept so the event fires only on a real transition; setting the
                // same value twice raises nothing.
                bool changed = _isProjectDirty;
                _isProjectDirty = value;
                if (changed != value)
                {
                    RaiseProjectIsDirtyChangedEvent();
                }
            }
        }

        public static string GetProductVersion()
        {
            return Application.ProductVersion.ToString();
        }

        public static string GetTempProjDir()
        {
            // In dev mode both the versioned folder and BEopt_devel get created, but only
            // BEopt_devel is returned.
            string res = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BEopt_" + MajorVersion);
            if (!Directory.Exists(res)) Directory.CreateDirectory(res);
            if (IsDev)
            {
                res = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BEopt_devel");
                if (!Directory.Exists(res)) Directory.CreateDirectory(res);
            }
            return res;
        }

        public static string GetMyDocumentsDir()
        {
            string myDir = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            // A path starting with two slashes is a network share rather than a local folder.
            if (myDir.StartsWith("//") || myDir.StartsWith(@"\\"))
            {//they don't have a local My Documents folder:  use AppData
                return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            }
            else
            {//try to write to My Documents:  the test file is deleted on close
                try
                {
                    // This is a write probe: a randomly named file with DeleteOnClose vanishes
                    // when disposed, and any exception it throws sends the caller to AppData
                    // instead.
                    using (File.Create(Path.Combine(myDir, Path.GetRandomFileName()), 1, FileOptions.DeleteOnClose))
                    {
                        //success:  do nothing
                    }
                    return myDir;
                }
                catch
                {
                    return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                }
            }
        }

        public static string GetTempInputDir(string version = "")
        {
            string myDocuments = GetMyDocumentsDir();
            string res = Path.Combine(myDocuments, "BEopt_" + (String.IsNullOrEmpty(version) ? MajorVersion : version));
            if (!Directory.Exists(res)) Directory.CreateDirectory(res);
            string TempInputDir = Path.Combine(res, Settings.Default.DataDirectory);
            if (!Directory.Exists(TempInputDir)) Directory.CreateDirectory(TempInputDir);
            // The dev override applies only when no explicit version was asked for, so a request
            // for a specific version still gets that version's folder.
            if (IsDev && String.IsNullOrEmpty(version))
            {
                res = Path.Combine(myDocuments, "BEopt_devel");
                if (!Directory.Exists(res)) Directory.CreateDirectory(res);
                TempInputDir = Path.Combine(res, Settings.Default.DataDirectory);
                if (!Directory.Exists(TempInputDir)) Directory.CreateDirectory(TempInputDir);
            }
            return res;
        }

        public static string GetPriorVersionTempInputDir()
        {
            string res = string.Empty;
            string priorVersion = string.Empty;
            foreach (string folder in CommonMethods.GetSubDirectories(GetMyDocumentsDir(), "BEopt_*", "My Documents"))
            {
                // Only folders whose names end in a three-part x.y.z version take part.
                Match m = Regex.Match(folder, @"\d+\.\d+\.\d+$");
                // Versions are compared as case-insensitive strings. A candidate wins if it sorts
                // above the best found so far and below the running MajorVersion.
                if (m.Success && string.Compare(priorVersion, m.Value, true) < 0 && string.Compare(MajorVersion, m.Value, true) > 0)
                {
                    priorVersion = m.Value;
                    res = folder;
                }
            }
            // If no older folder exists, the second pass takes the highest version found, which
            // may be the current one. If no folder matches at all, the result is an empty string.
            if (string.IsNullOrEmpty(res))
            {//no older version: take the highest version found
                foreach (string folder in CommonMethods.GetSubDirectories(GetMyDocumentsDir(), "BEopt_*", "My Documents"))
                {
                    Match m = Regex.Match(folder, @"\d+\.\d+\.\d+$");
                    if (m.Success && string.Compare(priorVersion, m.Value, true) < 0)
                    {
                        priorVersion = m.Value;
                        res = folder;
                    }
                }
            }
            return res;
        }

        public static string GetTempPath(string version = "")
        {
            string res;
            if (IsDev && String.IsNullOrEmpty(version))
            {
                res = Path.Combine(Path.GetTempPath(), "BEopt_devel");
            }
            else
            {
                res = Path.Combine(Path.GetTempPath(), "BEopt_" + (String.IsNullOrEmpty(version) ? MajorVersion : version));
            }
            // Unlike the other helpers, this one creates the folder through
            // CommonMethods.MkDirIfNotExists.
            CommonMethods.MkDirIfNotExists(res, 5, 1000, null);
            return res;
        }

        public static string MajorVersion
        {
            get
            {
                Version res = new Version(Application.ProductVersion);
                return res.Major.ToString() + "." + res.Minor.ToString() + "." + res.Build.ToString();
            }
        }

        private static bool? _isDev;
        public static bool IsDev
        {
            get
            {
                // The value is worked out once from the startup folder's last path segment and
                // then cached.
                if (!_isDev.HasValue)
                {
                    _isDev = false;
                    string[] startPathSplit = Application.StartupPath.Split(Path.DirectorySeparatorChar);
                    string lastSplit = startPathSplit[startPathSplit.Count() - 1];
                    if (lastSplit == "debug" || lastSplit == "release") _isDev = true;
                }
                return _isDev.Value;
            }
        }

        private static bool _isLocal = false;
        public static bool IsLocal
        {
            get { return _isLocal; }
            set { _isLocal = value; }
        }

        public static string TitlebarName(string BEoptProjectSaveFilename, bool isProjectLoading, bool ProjectClosed, string AppType, bool isSplash = false, bool preventSuffixStr = false)
        {
            string projString = String.Empty;
            string devString = String.Empty;
            string appTypeString = String.Empty;

            // The splash screen and a closed project show no project part at all.
            if (!isSplash && !ProjectClosed)
            {
                if (String.IsNullOrEmpty(BEoptProjectSaveFilename))
                {
                    projString = " - New Project";
                }
                else
                {
                    projString = " - " + Path.GetFileNameWithoutExtension(BEoptProjectSaveFilename);
                }

                // The asterisk is left off while a project is loading, so a load does not look
                // like an unsaved edit.
                if (ApplicationInfo.IsProjectDirty && !isProjectLoading && !preventSuffixStr)
                {
                    projString += "*";
                }
            }

            if (ApplicationInfo.IsDev) 
            {
                if (ApplicationInfo.IsLocal)
                {
                    devString = "Local";
                }
                devString += "-dev";
            }

            // The app type does not depend on isSplash; it is hidden only while loading, after a
            // close, or when suffixes are suppressed.
            if ((!String.IsNullOrEmpty(AppType)) && (!isProjectLoading) && (!ProjectClosed) && !preventSuffixStr)
            {
                appTypeString = " [" + AppType + "]";
            }

            return Application.ProductName + devString + " " + Application.ProductVersion + projString + appTypeString;

        }

        public delegate void BEoptProjectIsDirtyChangedHandler();
        public static event BEoptProjectIsDirtyChangedHandler BEoptProjectIsDirtyChanged;
        /// <summary>
        /// This is public, so callers can notify subscribers without changing the flag. The null
        /// check skips the call when nobody has subscribed.
        /// </summary>
        public static void RaiseProjectIsDirtyChangedEvent()
        {
            if (BEoptProjectIsDirtyChanged != null)
            {
                BEoptProjectIsDirtyChanged();
            }
        }

		private static string _startuppath = String.Empty;
		public static string StartupPath
		{
			get
			{
				// The path is computed on the first read and reused afterwards, so a later change
				// to IsLocal has no effect on it.
				if (String.IsNullOrEmpty(_startuppath))
				{
					_startuppath = Application.StartupPath;
					if (ApplicationInfo.IsLocal) //remove suffixes as needed
					{
						// Two trailing path segments are removed, so "C:\a\bin\debug" becomes
						// "C:\a".
						for (int i = 1; i <= 2; i++)
						{
							_startuppath = _startuppath.Substring(0, _startuppath.LastIndexOf(Path.DirectorySeparatorChar));
						}
					}
				}
				return _startuppath;
			}
		}

    }

}
