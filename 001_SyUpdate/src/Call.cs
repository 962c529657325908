/*
 * Checks a remote server for a newer build of the running program and, when the server replies
 * with a message, offers the user an update that is carried out by an embedded updater. The static
 * constructor fills the shared fields from the entry assembly, and CheckVersion posts those values
 * to Server and reads the reply. RunUpdate makes sure Update\Update.exe matches the embedded copy,
 * starts it with the server, ServerDic and ExeName, then ends this process. Export rebuilds the
 * Update folder from the embedded resources.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Reflection;
using System.Text;
using System.Threading;

namespace Sy.Update
{
    public class CallClient
    {
        public string ProgramName { get; set; }
    }

    public static class Call
    {
        public static string ExePath;
        public static string ExeName;
        public static string ExeVersion;
        public static string Server = "http://updates.example:10101/";
        /// <summary>
        /// Lower-cased entry module name with ".exe" removed, e.g. "App.EXE" becomes "app"; it is
        /// sent in the version request and passed to the updater.
        /// </summary>
        public static string ServerDic;

        /// <summary>
        /// Runs once before any member of Call is used; GetEntryAssembly gives the starting
        /// executable, so the fields describe the host program rather than this library.
        /// </summary>
        static Call()
        {
            Assembly AssemblyData = Assembly.GetEntryAssembly();
            AssemblyName AssemblyName = AssemblyData.GetName();
            string Path = AssemblyData.Location;
            ExeVersion = AssemblyName.Version.ToString();
            ExePath = System.IO.Path.GetDirectoryName(Path);
            ExeName = System.IO.Path.GetFileName(Path);
            ServerDic = AssemblyData.ManifestModule.Name.ToLower().Replace(".exe", "");
        }

        public enum CheckMode
        {
            Sync = 0,
            Async = 1
        }

        public static void CheckVersion(Call.CheckMode CheckMode = Call.CheckMode.Async)
        {
            // The parameterless overload is picked for the Action, so in Async mode the check runs
            // through BeginInvoke without the caller waiting for it or seeing its outcome.
            Action Check = CheckVersion;
            if (CheckMode == Call.CheckMode.Async)
                Check.BeginInvoke(null, null);
            else
                Check();
        }

        private static void CheckVersion()
        {
            const string Format = "ServerDic:{0},ExeVersion:{1},Over";
            string UpdateDic = System.IO.Path.Combine(ExePath, "Update", "Version.cfg");
            // A Version.cfg in the Update folder overrides the assembly version and replaces
            // ExeVersion for every later call too.
            if (Sy.IO.File.Exists(UpdateDic)) ExeVersion = Sy.IO.File.ReadAllText(UpdateDic);
            byte[] Binary = Encoding.UTF8.GetBytes(string.Format(Format, ServerDic, ExeVersion));

            string Html =
                    Sy.Net.Mod_HTTP.TryGetHtml(Server, null, null, Binary,
                    "Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/70.0.3538.25 Safari/537.36 Core/1.70.3676.400 QQBrowser/10.4.3505.400",
                    null,
                    "text/html,application/xhtml+xml,application/xml;q=0.9,image/webp,image/apng,*/*;q=0.8",
                    "zh-CN,zh;q=0.9");

            const string MsgCMD = "Msg:";
            // Only a reply starting with "Msg:" triggers the prompt; the text after it is shown,
            // the first button runs RunUpdate and the second does nothing.
            if (Html.StartsWith(MsgCMD))
            {
                string Msg = Html.After(MsgCMD);
                Sy.UI.Form.MsgBox.Show(Msg, new string[] { "更新", "继续使用旧版" }, "提示", null,
                    new Action[] { RunUpdate, () => { } });
            }
        }

        private static void RunUpdate()
        {
            string Loc = System.IO.Path.Combine(ExePath, "Update", "Update.exe");
            Mod_GlobalFunction.Nop(new object[] { My.Resources.Resources.Update_exe.Length });
            if (Sy.IO.File.Exists(Loc))
            {
                string LocalID = Sy.Security.FileID.Calc(Loc);
                string ResourceID = Sy.Security.FileID.Calc(My.Resources.Resources.Update_exe);
                // Export runs when the embedded updater's ID differs from the file on disk; a null
                // ResourceID makes the comparison null rather than false, so nothing is exported.
                if (ResourceID?.Equals(LocalID) == false) Export();
            }
            else
            {
                Export();
            }
            string cmd = string.Format("\"{0}|{1}|{2}\"", Server, ServerDic, ExeName);
            Process.Start(Loc, cmd);
            // This process ends right after the updater starts, so RunUpdate never returns to the
            // message box.
            Environment.Exit(0);
        }

        public static void Export()
        {
            Mod_GlobalFunction.Nop(new object[] { My.Resources.Resources.Update_exe.Length });
            string Path = System.IO.Path.Combine(ExePath, "Update");
            System.IO.Directory.CreateDirectory(Path);
            #region File Uneed
            // Every existing file in Update is deleted first; a failure on one file is shown in a
            // message box and the loop goes on, while a failure listing the folder skips deletion
            // entirely.
            try
            {
                foreach (string OldFile in System.IO.Directory.GetFiles(Path))
                {
                    try
                    {
                        Sy.IO.File.Delete(OldFile);
                    }
                    catch (Exception ex)
                    {
                        Microsoft.VisualBasic.Interaction.MsgBox(ex.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "Err DELETE OLD FILE Update.Call.Export#91");
                    }
                }
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.Interaction.MsgBox(ex.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "Err ENUM DIRECTORY FILE Update.Call.Export#95");
            }
            #endregion
            #region File Write
            // The first pass writes resources ending in pdb, dll or config, each under its
            // resource name, so the supporting files are in place before any executable; xml
            // resources are never written.
            foreach (DictionaryEntry Item in My.Resources.Resources.ResourceManager.GetResourceSet(Thread.CurrentThread.CurrentUICulture, false, false))
            {
                string FileName = Item.Key.ToString();
                object FileValue = Item.Value;
                if (FileName.EndsWith(new string[] { "pdb", "dll", "config" }, StringComparison.OrdinalIgnoreCase))
                {
                    try
                    {
                        Sy.IO.File.WriteAllBytes(System.IO.Path.Combine(Path, FileName), (byte[])FileValue);
                    }
                    catch (Exception ex)
                    {
                        Microsoft.VisualBasic.Interaction.MsgBox(ex.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "Err WriteAllBytes(FILES) Update.Call.Export#107");
                    }
                }
            }

            foreach (DictionaryEntry Item in My.Resources.Resources.ResourceManager.GetResourceSet(Thread.CurrentThread.CurrentUICulture, false, false))
            {
                string FileName = Item.Key.ToString();
                object FileValue = Item.Value;
                // The second pass writes the executables, including the Update.exe that RunUpdate
                // launches; write errors are shown and the loop continues.
                if (FileName.EndsWith(new string[] { "exe" }, StringComparison.OrdinalIgnoreCase))
                {
                    try
                    {
                        Sy.IO.File.WriteAllBytes(System.IO.Path.Combine(Path, FileName), (byte[])FileValue);
                    }
                    catch (Exception ex)
                    {
                        Microsoft.VisualBasic.Interaction.MsgBox(ex.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "Err WriteAllBytes(Exe) Update.Call.Export#119");
                    }
                }
            }
            #endregion
        }
    }
}
