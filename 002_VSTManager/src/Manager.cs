/*
 * Keeps the shared plugin catalogue VSTList, which holds built-in effects from the AudioEngine
 * list and external DLL plugins, and turns it into effect objects and menus. ScanVSTs refreshes
 * the catalogue: it reloads the built-ins, drops entries whose files are gone, then runs an
 * external tester process on each new or resized DLL and reads back the plugin info the tester
 * writes to a temp file. CreateVSTMenu and CreateVSTMenu2 then build menus from the catalogue, and
 * each plugin item carries the entry's Path as its Tag. GetVstInfo and GetVSTObj resolve such a
 * path back to an entry or to a new effect. VSTList must be assigned before any of these static
 * methods run, because none of them creates it.
 */
using AudioEngine;
using GlobalDefinitions;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using VSTManager.My;
using VstInfo = GlobalDefinitions.Vsts.VstInfo;

namespace VSTManager
{
    public class Manager
    {
        [DebuggerNonUserCode]
        public Manager()
        {
        }

        /// <summary>
        /// Set by VSTMenu_Click to the Tag of the last clicked item, which is a plugin's Path, or
        /// "" for a folder item.
        /// </summary>
        public static string mnuClickedItem;
        /// <summary>
        /// The "Copy from..." item added to the end of the effects menu each time ScanVSTs
        /// finishes.
        /// </summary>
        public static MenuItem mnuCopy;
        public static ContextMenu VstFXContextMenu = new ContextMenu();
        public static ContextMenu VstInstrumentsContextMenu = new ContextMenu();
        public static List<VstInfo> VSTList;
        /// <summary>
        /// Set true after the first failure to start the tester, after which later failures show no
        /// message box, so the error appears at most once while this static stays set.
        /// </summary>
        private static bool _showErrors;

        /// <summary>
        /// A path starting with "GF\" or "GF:" (compared case-insensitively) names a built-in
        /// effect: that text is removed and the rest goes to the built-in factory, e.g. "GF:Reverb"
        /// gives "Reverb". Any other path gets a new VSTFx built from only the sample rate and
        /// clock; dllVstPath is not passed to it.
        /// </summary>
        public static VSTFx GetVSTObj(string dllVstPath, int SampleRate, MidiClock MidiClock)
        {
            if (Strings.StrComp(Strings.Left(dllVstPath, 3), "GF\\", CompareMethod.Text) == 0)
            {
                return AudioEngine.DrateRix.AudioFxListClass.GetNewFxObj(Strings.Replace(dllVstPath, "GF\\", "", 1, -1, CompareMethod.Text), SampleRate, MidiClock);
            }
            else if (Strings.StrComp(Strings.Left(dllVstPath, 3), "GF:", CompareMethod.Text) == 0)
            {
                return AudioEngine.DrateRix.AudioFxListClass.GetNewFxObj(Strings.Replace(dllVstPath, "GF:", "", 1, -1, CompareMethod.Text), SampleRate, MidiClock);
            }
            else
            {
                return new VSTFx(SampleRate, MidiClock);
            }
        }

        /// <summary>
        /// Builds a fresh effect of the same kind from the source's dllPath and copies only its
        /// DisplayName; returns null when GetVSTObj does.
        /// </summary>
        public static VSTFx CloneVST(VSTFx SourceVst, int SampleRate, MidiClock MidiClock)
        {
            VSTFx VST;
            VST = GetVSTObj(SourceVst.Info.dllPath, SampleRate, MidiClock);
            if (VST != null)
            {
                VST.DisplayName = SourceVst.DisplayName;
            }
            else
            {
                return null;
            }
            return VST;
        }

        /// <summary>
        /// Sentinel FileSize that marks built-in entries in VSTList; a real file never has a
        /// negative length, so pvClearAndAdd_DrateRix and pvCleanMissingVSTs use it to tell
        /// built-ins apart from DLLs.
        /// </summary>
        private const int GFEffectFileSize = -1;

        /// <summary>
        /// Adds one catalogue entry for each name in the built-in effect list. Each effect is
        /// created only to read its Info, and its Path gets the "GF\" prefix that GetVSTObj and
        /// GetVstInfo recognise.
        /// </summary>
        private static void LoadDrateRix()
        {
            MidiClock MidiClock;
            object NotUsed;
            VstInfo GFEffect;
            string[] f_list;
            string gf_name;
            VSTFx ef;
            NotUsed = new object();
            // A throwaway clock fills the factory's parameter; the effects created here are not
            // kept.
            MidiClock = new MidiClock(ref NotUsed);
            f_list = AudioEngine.DrateRix.AudioFxListClass.FxList;
            int FxIndex;
            for (FxIndex = 0; FxIndex < f_list.Length; FxIndex += 1)
            {
                gf_name = f_list[FxIndex];
                ef = AudioEngine.DrateRix.AudioFxListClass.GetNewFxObj(gf_name, AE.SampleRate, MidiClock);
                GFEffect = new VstInfo();
                GFEffect.Enabled = true;
                GFEffect.FileSize = GFEffectFileSize;
                GFEffect.NonCompatible = false;
                GFEffect.Path = "GF\\" + gf_name;
                GFEffect.Valid = true;
                GFEffect.VstINFO = ef.Info;
                GFEffect.RelativeFolderPath = "BRIRETO Software";
                GFEffect.SettingsPath = ef.Info.productName;
                // Adds without checking for duplicates, so callers must first remove older
                // built-in entries, as pvClearAndAdd_DrateRix does.
                VSTList.Add(GFEffect);
            }
        }

        /// <summary>
        /// Lets a caller follow scan progress: ScanVSTs raises ScanEffect with the DLL's file name
        /// before each tester run.
        /// </summary>
        public class VSTManagerEventClass
        {
            public delegate void ScanEffectEventHandler(string DllName);

            private ScanEffectEventHandler ScanEffectEvent;
            public event ScanEffectEventHandler ScanEffect
            {
                add
                {
                    // Adding and removing handlers both lock the instance, so concurrent changes
                    // cannot lose a handler.
                    lock (this)
                        ScanEffectEvent += value;
                }
                remove
                {
                    lock (this)
                        ScanEffectEvent -= value;
                }
            }

            public void RaiseEvent_ScanEffect(string DllName)
            {
                // Copying the delegate to a local first means a handler removed on another thread
                // between the null check and the call cannot cause a null invocation.
                ScanEffectEventHandler ScanEffectEvent = this.ScanEffectEvent;
                if (ScanEffectEvent != null)
                    ScanEffectEvent(DllName);
            }

            [DebuggerNonUserCode()]
            public VSTManagerEventClass()
            {
            }
        }

        /// <summary>
        /// Order matters: built-ins are reloaded and missing files dropped before DLLs are
        /// compared, and the effects menu is rebuilt last from the final list. Built-ins are
        /// reloaded and the menu is rebuilt even when VSTs are disabled.
        /// </summary>
        public static void ScanVSTs(VSTManagerEventClass EventObj)
        {
            Process VSTExe = null;
            VstInfo VST;

            pvClearAndAdd_DrateRix();
            pvCleanMissingVSTs();
            if (GlobalSettings.Engine.VSTsEnabled)
            {
                List<UtilMod.FilePathClass> DLLfiles;
                string RelPath = Util.GetAbsolutePath(GlobalSettings.VSTTesterPath, false);
                DLLfiles = UtilMod.GetFilesAt(GlobalSettings.Engine.VSTPaths.ToArray());
                foreach (UtilMod.FilePathClass DLLfile in DLLfiles)
                {
                    string DLLpath = DLLfile.FilePath;
                    // check if VST already scanned and its filesize
                    VST = GetVstInfo(DLLpath);
                    FileInfo Fd = new FileInfo(DLLpath);
                    // A DLL is rescanned only when it has no entry or its length differs from the
                    // stored FileSize; an unchanged file keeps its entry, whatever the earlier
                    // scan produced.
                    if (VST == null || Fd.Length != VST.FileSize)
                    {
                        // report event scaneffect
                        if (EventObj != null)
                            EventObj.RaiseEvent_ScanEffect(Path.GetFileName(DLLfile.FilePath));
                        bool RunOk = false;
                        // A changed file's old entry goes, so the new one is the only one found.
                        if (VST != null)
                            VSTList.Remove(VST);
                        // The placeholder is disabled and marked NonCompatible, and the list is
                        // saved before the tester runs. If the tester fails or the scan is cut
                        // short, the DLL stays listed with its current size, stays hidden from
                        // menus, and is skipped by later scans until the file changes.
                        pvSaveDummyVSTInfo(DLLfile, Fd);
                        string tmpfile = Path.GetTempFileName();
                        ProcessStartInfo startinfo = new ProcessStartInfo();
                        // The tester gets the DLL path and a temp file path, each quoted so spaces
                        // survive, and must write the plugin info to that file.
                        startinfo.Arguments = "\"" + DLLpath + "\" \"" + tmpfile + "\"";
                        startinfo.FileName = RelPath;
                        startinfo.WindowStyle = ProcessWindowStyle.Minimized;
                        RunOk = false;
                        try
                        {
                            VSTExe = Process.Start(startinfo);
                            RunOk = true;
                        }
                        catch (Exception ex)
                        {
                            if (_showErrors == false)
                            {
                                Interaction.MsgBox("Could not start vst tester. VST Plugins won't be scanned" + "\r\n" + ex.Message, MsgBoxStyle.OkOnly, "Error");
                                _showErrors = true;
                            }
                        }
                        if (RunOk)
                        {
                            // Success needs the tester to exit within 30 seconds with exit code 1;
                            // any other code, or a timeout, leaves the placeholder in place. On
                            // timeout the process is not killed; only its handle is closed.
                            if (VSTExe.WaitForExit(30000))
                            {
                                if (VSTExe.ExitCode != 1)
                                {
                                    RunOk = false;
                                }
                            }
                            else
                            {
                                RunOk = false;
                            }
                            VSTExe.Close();
                        }
                        if (RunOk)
                        {
                            VSTFx.VST_INFO_Class SerINFO;
                            SerINFO = new VSTFx.VST_INFO_Class();
                            bool InfoFileInOk;
                            object SerObj = SerINFO;
                            // SerObj is passed by ref so the deserializer can replace it, and the
                            // result is used only when the call reports success.
                            InfoFileInOk = Util.DeSerializeOBJ_FromFile(tmpfile, ref SerObj);
                            SerINFO = (VSTFx.VST_INFO_Class)SerObj;
                            if (InfoFileInOk)
                            {
                                VST = new VstInfo();
                                VST.Enabled = true;
                                VST.FileSize = (int)Fd.Length;
                                VST.Path = DLLpath;
                                VST.Valid = true;
                                VST.VstINFO = SerINFO;
                                // Plugins written for a VST version below 2300, or without
                                // replacing processing, are kept but flagged NonCompatible. That
                                // flag hides them from menus and skips the renaming below.
                                VST.NonCompatible = (VST.VstINFO.effectWrittenForVstVersion < 2300) | (VST.VstINFO.CanReplacingProcess == false);
                                // The relative folder is the directory part of the path once the
                                // scan folder is removed, e.g. "C:\Plugins\Synths\Foo.dll" with
                                // source "C:\Plugins" gives "\Synths", which is trimmed to
                                // "Synths".
                                VST.RelativeFolderPath = Path.GetDirectoryName(Strings.Replace(DLLpath, DLLfile.SourceFolder, "", 1, -1, CompareMethod.Text));
                                if (Operators.CompareString(VST.RelativeFolderPath, "", false) != 0)
                                {
                                    if (Operators.CompareString(Strings.Left(VST.RelativeFolderPath, 1), Path.DirectorySeparatorChar.ToString(), false) == 0)
                                        VST.RelativeFolderPath = Strings.Right(VST.RelativeFolderPath, VST.RelativeFolderPath.Length - 1);
                                }
                                // SettingsPath names the plugin's presets folder in
                                // SetupVSTPresetsPath, so compatible plugins need distinct values.
                                VST.SettingsPath = Path.GetFileNameWithoutExtension(DLLpath);
                                // Check uniqueness
                                if (VST.NonCompatible == false)
                                {
                                    int i;
                                    bool Renamed;
                                    i = 1;
                                    // On each case-insensitive clash the number suffix grows and
                                    // the whole list is checked again: with "Foo" and "Foo-2"
                                    // taken, "Foo" becomes "Foo-2" and then "Foo-3".
                                    do
                                    {
                                        Renamed = false;
                                        foreach (VstInfo V in VSTList)
                                        {
                                            if (Strings.StrComp(V.SettingsPath, VST.SettingsPath, CompareMethod.Text) == 0)
                                            {
                                                i += 1;
                                                VST.SettingsPath = Path.GetFileNameWithoutExtension(DLLpath) + "-" + Conversions.ToString(i);
                                                Renamed = true;
                                                break;
                                            }
                                        }
                                    } while (Renamed);
                                }
                                // Drops the last entry, which must be the placeholder
                                // pvSaveDummyVSTInfo just added for this DLL, and puts the real
                                // entry in its place.
                                VSTList.RemoveAt(VSTList.Count - 1);
                                VSTList.Add(VST);
                            }
                        }
                        try
                        {
                            // The temp file is needed only for the read above, so errors while
                            // deleting it are ignored.
                            File.Delete(tmpfile);
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            // Create Vst sub menu
            VstFXContextMenu.MenuItems.Clear();
            // Passing true selects effects, meaning entries not flagged as instruments.
            CreateVSTMenu(true, VstFXContextMenu);
            VstFXContextMenu.MenuItems.Add("-");
            mnuCopy = VstFXContextMenu.MenuItems.Add("Copy from...");
        }

        /// <summary>
        /// Builds the placeholder for a DLL that is about to be scanned, using the same
        /// relative-folder logic as ScanVSTs and an empty SettingsPath. It adds the placeholder
        /// last and saves the whole list.
        /// </summary>
        private static void pvSaveDummyVSTInfo(UtilMod.FilePathClass dllfile, FileInfo fi)
        {
            VstInfo VSTinf = new VstInfo();
            string DLLpath = dllfile.FilePath;
            VSTinf.Enabled = false;
            VSTinf.FileSize = (int)fi.Length;
            VSTinf.Path = DLLpath;
            VSTinf.Valid = true;
            VSTinf.NonCompatible = true;
            VSTinf.RelativeFolderPath = Path.GetDirectoryName(Strings.Replace(DLLpath, dllfile.SourceFolder, "", 1, -1, CompareMethod.Text));
            if (Operators.CompareString(VSTinf.RelativeFolderPath, "", false) != 0)
            {
                if (Operators.CompareString(Strings.Left(VSTinf.RelativeFolderPath, 1), Path.DirectorySeparatorChar.ToString(), false) == 0)
                    VSTinf.RelativeFolderPath = Strings.Right(VSTinf.RelativeFolderPath, VSTinf.RelativeFolderPath.Length - 1);
            }
            VSTinf.SettingsPath = "";
            VSTList.Add(VSTinf);
            GlobalSettings.SaveVSTList();
        }

        /// <summary>
        /// Removing an item inside foreach makes the enumerator throw on its next step, so the loop
        /// breaks after each removal and starts again until a pass removes nothing.
        /// </summary>
        private static void pvClearAndAdd_DrateRix()
        {
            bool Removed;
            do
            {
                Removed = false;
                foreach (VstInfo V in VSTList)
                {
                    if (V.FileSize == GFEffectFileSize)
                    {
                        VSTList.Remove(V);
                        Removed = true;
                        break;
                    }
                }
            } while (Removed);
            LoadDrateRix();
        }

        /// <summary>
        /// Drops DLL entries whose file no longer exists, restarting after each removal for the
        /// same reason. Built-ins are skipped because their "GF\" paths are not files.
        /// </summary>
        private static void pvCleanMissingVSTs()
        {
            bool all_ok;
            do
            {
                all_ok = true;
                foreach (VstInfo V in VSTList)
                {
                    if (V.FileSize != GFEffectFileSize)
                    {
                        if (My.MyProject.Computer.FileSystem.FileExists(V.Path) == false)
                        {
                            VSTList.Remove(V);
                            all_ok = false;
                            break;
                        }
                    }
                }
            } while (!(all_ok == true));
        }
        // Create a cascade menu with all the paths and vsts
        public static void CreateVSTMenu(bool FxVSTs, Menu outMenu)
        {
            Menu Cmenu = outMenu;
            // Sorts the shared list in place by the order VstInfo defines, so the menu follows
            // that order.
            VSTList.Sort();
            foreach (VstInfo V in VSTList)
            {
                Menu submenu;
                submenu = Cmenu;
                // Only enabled, valid and compatible entries appear; FxVSTs true keeps effects and
                // false keeps instruments.
                if (V.Enabled & (V.NonCompatible == false) & V.Valid)
                {
                    if (V.VstINFO.isInstrument != FxVSTs)
                    {
                        string[] Menu_Paths;
                        // MenuPath is split on backslashes into nested submenus, e.g.
                        // "Synths\Pads" gives Synths > Pads with the plugin item under Pads. Empty
                        // segments from leading, trailing or doubled separators are skipped.
                        Menu_Paths = Strings.Split(V.MenuPath, "\\");
                        int t;
                        int LastIndex;
                        LastIndex = Menu_Paths.GetUpperBound(0);
                        for (t = 0; t <= LastIndex; t += 1)
                        {
                            if (Operators.CompareString(Menu_Paths[t], "", false) != 0)
                            {
                                MenuItem Found = null;
                                foreach (MenuItem mi in submenu.MenuItems)
                                {
                                    // Folder items are matched by text and by the "/f/" tag, so
                                    // plugins in the same folder share one submenu and a plugin
                                    // item with the same text is never taken for a folder.
                                    if (Operators.CompareString(mi.Text, Menu_Paths[t], false) == 0 && Operators.ConditionalCompareObjectEqual(mi.Tag, "/f/", false))
                                    {
                                        Found = mi;
                                        break;
                                    }
                                }
                                if (Found == null)
                                {
                                    Found = submenu.MenuItems.Add(Menu_Paths[t]);
                                    Found.Tag = "/f/";
                                }
                                submenu = Found;
                            }
                        }
                        MenuItem Mitem;
                        // The plugin item holds the plugin Path in Tag, which VSTMenu_Click copies
                        // to mnuClickedItem and which GetVSTObj or GetVstInfo can resolve.
                        Mitem = submenu.MenuItems.Add(V.DisplayName, VSTMenu_Click);
                        Mitem.Tag = V.Path;
                    }
                }
            }
        }

        /// <summary>
        /// Builds the same tree as CreateVSTMenu but for a ToolStrip menu, sending plugin clicks to
        /// the caller's handler instead of VSTMenu_Click.
        /// </summary>
        public static void CreateVSTMenu2(bool FxVSTs, ToolStripDropDownItem outMenu, EventHandler onClick)
        {
            ToolStripDropDownItem Cmenu = outMenu;
            VSTList.Sort();
            foreach (VstInfo V in VSTList)
            {
                ToolStripDropDownItem submenu;
                submenu = Cmenu;
                if (V.Enabled & (V.NonCompatible == false) & V.Valid)
                {
                    if (V.VstINFO.isInstrument != FxVSTs)
                    {
                        string[] Menu_Paths;
                        Menu_Paths = Strings.Split(V.MenuPath, "\\");
                        int t;
                        int LastIndex;
                        LastIndex = Menu_Paths.GetUpperBound(0);
                        for (t = 0; t <= LastIndex; t += 1)
                        {
                            if (Operators.CompareString(Menu_Paths[t], "", false) != 0)
                            {
                                ToolStripDropDownItem Found = null;
                                foreach (ToolStripDropDownItem mi in submenu.DropDownItems)
                                {
                                    if (Operators.CompareString(mi.Text, Menu_Paths[t], false) == 0 && Operators.ConditionalCompareObjectEqual(mi.Tag, "/f/", false))
                                    {
                                        Found = mi;
                                        break;
                                    }
                                }
                                if (Found == null)
                                {
                                    Found = (ToolStripDropDownItem)submenu.DropDownItems.Add(Menu_Paths[t]);
                                    Found.Tag = "/f/";
                                }
                                submenu = Found;
                            }
                        }
                        ToolStripDropDownItem Mitem;
                        Mitem = (ToolStripDropDownItem)submenu.DropDownItems.Add(V.DisplayName, null, onClick);
                        Mitem.Tag = V.Path;
                    }
                }
            }
        }

        /// <summary>
        /// Searches the list in order by Path, case-insensitively, and returns the first match or
        /// null. A leading "GF:" is first rewritten to "GF\" because built-in entries are stored
        /// that way.
        /// </summary>
        public static VstInfo GetVstInfo(string FilePath)
        {
            if (Strings.StrComp(Strings.Left(FilePath, 3), "GF:", CompareMethod.Text) == 0)
                FilePath = Strings.Replace(FilePath, "GF:", "GF\\", 1, 1, CompareMethod.Text);
            foreach (VstInfo i in VSTList)
            {
                if (Strings.StrComp(i.Path, FilePath, CompareMethod.Text) == 0)
                    return i;
            }
            return null;
        }

        /// <summary>
        /// A folder item's "/f/" tag is turned into "", so mnuClickedItem holds either a plugin
        /// Path or nothing.
        /// </summary>
        private static void VSTMenu_Click(object sender, EventArgs e)
        {
            mnuClickedItem = Conversions.ToString(((MenuItem)sender).Tag);
            if (Operators.CompareString(mnuClickedItem, "/f/", false) == 0)
            {
                mnuClickedItem = "";
            }
        }

        /// <summary>
        /// Points the effect's presets folder at VSTPresetsPath plus the entry's SettingsPath and
        /// creates the folder if it is missing. When custom presets are skipped, or creation fails
        /// after a message box, PresetsPath is "".
        /// </summary>
        public static void SetupVSTPresetsPath(VSTFx VST, VstInfo info)
        {
            if (GlobalSettings.VSTSkipCustomPresets)
            {
                VST.PresetsPath = "";
                return;
            }
            VST.PresetsPath = Util.GetAbsolutePath(GlobalSettings.VSTPresetsPath + "\\" + info.SettingsPath, false);
            if (Directory.Exists(VST.PresetsPath) == false)
            {
                try
                {
                    FileSystem.MkDir(VST.PresetsPath);
                }
                catch (Exception)
                {
                    Interaction.MsgBox("Error creating VST Presets path" + "\r\n" + VST.PresetsPath, MsgBoxStyle.OkOnly);
                    VST.PresetsPath = "";
                }
            }
        }
    }
}
