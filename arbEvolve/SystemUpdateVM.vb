' Keeps two static collections of application files: CurrentFiles, whose Update runs when it
' reports pending updates, and ObsoleteFiles, whose Delete runs as a periodic cleanup. The shared
' constructor fills both collections through long runs of Add calls. It also renames or deletes
' one specific assembly file, and then initialises both collections once their lists are complete.
' UpdateFiles is the entry point. When CurrentFiles has pending updates, it hands both callbacks
' to that collection's Update. Otherwise it may start a background deletion of obsolete files, at
' most once a month by a saved setting, and invokes onUpdated straight away. A shared constructor
' always runs before any shared member is used, so both collections are built and initialised
' before UpdateFiles reads them.
Imports System.IO
Imports mivoNor

''' <summary>
''' Only shared members are shown, so the class is used without an instance. Callers reach it
''' through UpdateFiles and the two collection properties, and the shared constructor has filled
''' those properties before any of them is reached.
''' </summary>
Public Class SystemUpdateVM : Inherits BaseVM
    ''' <summary>
    ''' Takes one of two paths on each call, never both. Pending updates in CurrentFiles go to its
    ''' Update; otherwise an optional background cleanup of ObsoleteFiles starts and onUpdated is
    ''' invoked directly. On the update path this method never invokes onUpdated itself: it passes
    ''' both callbacks through, so when onUpdated fires depends on Update. Passing Nothing for
    ''' onUpdated throws a NullReferenceException at the Invoke on the cleanup path.
    ''' </summary>
    Public Shared Sub UpdateFiles(onUpdated As Action, onFileUpdated As CheckFileCollection.FileUpdated)
        ' UpdatesPending is read as a count. Any value above zero, even a single file, sends the
        ' call down the update path and skips the monthly cleanup check for this call entirely.
        If CurrentFiles.UpdatesPending > 0 Then
            CurrentFiles.Update(onUpdated, onFileUpdated)
        Else
            ' Limits cleanup to once a month; the threshold is midnight today moved back one
            ' month. Example: if today is the 15th, the threshold is midnight on the 15th of the
            ' previous month. A saved stamp from the 10th of that month is earlier, so cleanup
            ' starts; one from the 20th is not, so the block is skipped. The stamp is saved with
            ' Now but compared against Today, so the time of day of the last run matters only
            ' against that midnight boundary.
            If My.Settings.DeletedOldFiles < Today.AddMonths(-1) Then
                ' The task is started with Call and its result is not awaited. Execution therefore
                ' moves on to onUpdated.Invoke without waiting here for the deletion to finish.
                Call TimedBackgroundWorker.RunTaskAsync("CheckFilesToDelete", Sub()
                                                                                  ' Delete runs first, and the stamp and save follow
                                                                                  ' only if it returns. If Delete throws, the setting
                                                                                  ' keeps its old value, and the next call that
                                                                                  ' reaches this branch starts the cleanup again.
                                                                                  ObsoleteFiles.Delete
                                                                                  ' The stamp records the moment the cleanup finished,
                                                                                  ' and it becomes the value compared in the month
                                                                                  ' check above on later calls.
                                                                                  My.Settings.DeletedOldFiles = Now
                                                                                  ' Save persists the new stamp so the monthly limit
                                                                                  ' holds across restarts. Without it, the updated
                                                                                  ' stamp would last only for the current run of the
                                                                                  ' process.
                                                                                  My.Settings.Save
                                                                              End Sub)
            End If
            ' Invoked on the cleanup path whether or not cleanup was started, and possibly before
            ' the background deletion has completed.
            onUpdated.Invoke

        End If
    End Sub
    ''' <summary>
    ''' Runs once, before the first use of any shared member, and does all of the setup. It
    ''' optionally removes a text file at a fixed path, then fills both collections through Add
    ''' calls in several blocks. It then handles one leftover assembly file and finally initialises
    ''' both collections. The blocks alternate between the two collections, and entries are added in
    ''' the order written.
    ''' </summary>
    Shared Sub New()
        ' Acts only when EH.IsAccordPC is true and the file at this fixed path exists. The
        ' existence check also covers a missing folder, for which File.Delete would throw
        ' DirectoryNotFoundException. This step has no link to the collections filled below.
        If EH.IsAccordPC AndAlso File.Exists("P:\Dropbox\Code\arbEvolve\arbEvolve\ArbMobile\bin\Debug\MissingFiles.txt") Then
            File.Delete("P:\Dropbox\Code\arbEvolve\arbEvolve\ArbMobile\bin\Debug\MissingFiles.txt")
        End If

        ' Every Add in this constructor takes four arguments: a file name, a Boolean flag, a
        ' version string and a timestamp literal.
        With CurrentFiles
            .Add("Newtonsoft.Json.dll", True, "6.0.4.17603", #8/3/2014 9:33:00 PM#)
            .Add("WPFToolkit.dll", True, "3.5.50211.1", #3/2/2010 11:09:00 AM#)
            .Add("Xceed.Wpf.Toolkit.dll", True, "2.2.0.0", #10/11/2014 5:09:00 PM#)
            .Add("aE_HatchPatterns.dwg", True, "20210716", #7/16/2021 5:11:00 PM#)
        End With
        ' File names repeat within ObsoleteFiles with different version strings and timestamps, so
        ' one name can stand for several retired builds of the same file. The name alone does not
        ' identify an entry in these blocks.
        With ObsoleteFiles
            .Add("Telerik.Windows.Controls.dll", True, "2015.1.0401.45", #11/19/2015 6:29:00 PM#)
            .Add("Telerik.Windows.Controls.GridView.dll", True, "2015.1.0401.45", #11/19/2015 6:29:00 PM#)
            .Add("Telerik.Windows.Controls.Input.dll", True, "2015.1.0401.45", #11/19/2015 6:29:00 PM#)
            .Add("Telerik.Windows.Controls.Navigation.dll", True, "2015.1.0401.40", #6/29/2015 3:49:00 PM#)
            .Add("Telerik.Windows.Data.dll", True, "2015.1.0401.45", #11/19/2015 6:29:00 PM#)
            .Add("Telerik.Windows.Controls.dll", True, "2016.1.112.40", #1/12/2016 4:08:00 AM#)
            .Add("Telerik.Windows.Controls.GridView.dll", True, "2016.1.112.40", #1/12/2016 4:08:00 AM#)
            .Add("Telerik.Windows.Controls.Input.dll", True, "2016.1.112.40", #1/12/2016 4:08:00 AM#)
            .Add("Telerik.Windows.Data.dll", True, "2016.1.112.40", #1/12/2016 4:08:00 AM#)
            .Add("Telerik.Windows.Controls.Navigation.dll", True, "2016.2.613.45", #6/13/2016 4:08:00 AM#)
            .Add("Telerik.Windows.Controls.Navigation.dll", True, "2016.1.112.40", #1/12/2016 4:08:00 AM#)
            .Add("Telerik.Windows.Controls.dll", True, "2016.2.613.45", #6/13/2016 4:08:00 AM#)
            .Add("Telerik.Windows.Controls.GridView.dll", True, "2016.2.613.45", #6/13/2016 4:08:00 AM#)
            .Add("Telerik.Windows.Controls.Input.dll", True, "2016.2.613.45", #6/13/2016 4:08:00 AM#)
            .Add("Telerik.Windows.Data.dll", True, "2016.2.613.45", #6/13/2016 4:08:00 AM#)

            .Add("Telerik.Windows.Controls.Navigation.dll", True, "2018.2.515.45", #5/15/2018 3:44:00 AM#)
            .Add("Telerik.Windows.Controls.dll", True, "2018.2.515.45", #5/15/2018 3:44:00 AM#)
            .Add("Telerik.Windows.Controls.GridView.dll", True, "2018.2.515.45", #5/15/2018 3:44:00 AM#)
            .Add("Telerik.Windows.Controls.Input.dll", True, "2018.2.515.45", #5/15/2018 3:44:00 AM#)
            .Add("Telerik.Windows.Data.dll", True, "2018.2.515.45", #5/15/2018 3:44:00 AM#)

            .Add("Telerik.Windows.Controls.Navigation.dll", True, "2018.2.620.45", #6/20/2018 3:17:00 AM#)
            .Add("Telerik.Windows.Controls.dll", True, "2018.2.620.45", #6/20/2018 3:17:00 AM#)
            .Add("Telerik.Windows.Controls.GridView.dll", True, "2018.2.620.45", #6/20/2018 3:17:00 AM#)
            .Add("Telerik.Windows.Controls.Input.dll", True, "2018.2.620.45", #6/20/2018 3:17:00 AM#)
            .Add("Telerik.Windows.Data.dll", True, "2018.2.620.45", #6/20/2018 3:17:00 AM#)

            ' Several names in this group and the groups above appear again in the next
            ' CurrentFiles block with a newer version string. The same file name therefore sits in
            ' both collections, and only the version string and timestamp passed tell those
            ' entries apart.
            .Add("Telerik.Windows.Controls.dll", True, "2019.2.618.45", #6/18/2019 3:59:00 AM#)
            .Add("Telerik.Windows.Controls.GridView.dll", True, "2019.2.618.45", #6/18/2019 3:50:00 AM#)
            .Add("Telerik.Windows.Controls.Input.dll", True, "2019.2.618.45", #6/18/2019 3:48:00 AM#)
            .Add("Telerik.Windows.Data.dll", True, "2019.2.618.45", #6/18/2019 3:48:00 AM#)
            .Add("Telerik.Windows.Controls.Chart.dll", True, "2019.2.618.45", #6/18/2019 3:51:00 AM#)


        End With
        ' This second CurrentFiles block adds to the same collection as the first. Splitting
        ' entries across With blocks does not create separate lists; it only groups the calls.
        With CurrentFiles

            .Add("MediaFoundation.dll", True, "3.1.0.0", #5/11/2021 2:04:00 PM#)
            .Add("SharpDX.Direct3D9.dll", True, "2.5.0.0", #5/11/2021 2:04:00 PM#)
            .Add("SharpDX.dll", True, "2.5.0.0", #5/11/2021 2:04:00 PM#)
            .Add("Telerik.Windows.Controls.Chart.dll", True, "2022.2.511.45", #5/11/2022 1:22:00 AM#)
            .Add("Telerik.Windows.Controls.dll", True, "2022.2.511.45", #5/11/2022 1:22:00 AM#)
            .Add("Telerik.Windows.Controls.GridView.dll", True, "2022.2.511.45", #5/11/2022 1:22:00 AM#)
            .Add("Telerik.Windows.Controls.Input.dll", True, "2022.2.511.45", #5/11/2022 1:22:00 AM#)
            .Add("Telerik.Windows.Controls.Media.dll", True, "2022.2.511.45", #5/11/2022 1:22:00 AM#)
            .Add("Telerik.Windows.Controls.Navigation.dll", True, "2022.2.511.45", #5/11/2022 1:22:00 AM#)
            .Add("Telerik.Windows.Data.dll", True, "2022.2.511.45", #5/11/2022 1:22:00 AM#)
            .Add("Telerik.Windows.MediaFoundation.dll", True, "2022.2.511.45", #5/11/2022 1:22:00 AM#)

            .Add("Microsoft.SqlServer.Types.dll", True, "2014.0120", #9/7/2015 11:11:00 AM#)
            .Add("System.Net.Http.Formatting.dll", True, "5.2.30128.0", #11/19/2015 6:29:00 PM#)
            .Add("System.Windows.Interactivity.dll", True, "1.0.1327.0", #11/19/2015 6:29:00 PM#)
            .Add("System.Text.Encodings.Web.dll", True, "5.0.20.51904", #10/19/2020 7:40:00 PM#)
            .Add("Microsoft.Maps.MapControl.WPF.dll", True, "1.0.1.0", #2/18/2015 10:10:00 AM#)
            .Add("Microsoft.Toolkit.Wpf.UI.XamlHost.dll", True, "6.1.2.13", #8/11/2020 7:02:00 PM#)
            .Add("Microsoft.Toolkit.Win32.UI.XamlHost.Managed.dll", True, "6.1.2.13", #8/11/2020 7:02:00 PM#)
            ' Entries are not limited to .dll files. This name ends in .winmd, and later blocks
            ' list .tx and .txv files, so the collections accept any file name.
            .Add("Microsoft.Toolkit.Win32.UI.XamlHost.winmd", True, "", #8/11/2020 7:02:00 PM#)

        End With
        ' Within each set below the five names differ. The two v12 sets, however, repeat the same
        ' five names with different version strings and timestamps.
        With ObsoleteFiles
            .Add("devDept.Eyeshot.Control.Wpf.v11.dll", True, "11.0.713.0", #6/27/2018 8:33:00 PM#)
            .Add("devDept.Eyeshot.Control.x86.Wpf.v11.dll", True, "11.0.713.0", #6/27/2018 8:33:00 PM#)
            .Add("devDept.Geometry.v11.dll", True, "11.0.713.0", #6/27/2018 8:33:00 PM#)
            .Add("devDept.Graphics.Wpf.v11.dll", True, "11.0.713.0", #6/27/2018 8:33:00 PM#)
            .Add("devDept.Graphics.Shaders.v11.dll", True, "11.0.713.0", #6/27/2018 8:33:00 PM#)

            .Add("devDept.Eyeshot.Control.Wpf.v12.dll", True, "12.0.456.0", #5/31/2019 11:59:00 AM#)
            .Add("devDept.Eyeshot.Control.x86.Wpf.v12.dll", True, "12.0.456.0", #5/31/2019 11:59:00 AM#)
            .Add("devDept.Geometry.v12.dll", True, "12.0.456.0", #5/31/2019 11:59:00 AM#)
            .Add("devDept.Graphics.Wpf.v12.dll", True, "12.0.456.0", #5/31/2019 11:59:00 AM#)
            .Add("devDept.Graphics.Shaders.v12.dll", True, "12.0.456.0", #5/31/2019 11:59:00 AM#)

            .Add("devDept.Eyeshot.Control.Wpf.v12.dll", True, "12.0.520.0", #8/13/2019 2:09:00 PM#)
            .Add("devDept.Eyeshot.Control.x86.Wpf.v12.dll", True, "12.0.520.0", #8/13/2019 2:09:00 PM#)
            .Add("devDept.Geometry.v12.dll", True, "12.0.520.0", #8/13/2019 2:09:00 PM#)
            .Add("devDept.Graphics.Wpf.v12.dll", True, "12.0.520.0", #8/13/2019 2:09:00 PM#)
            .Add("devDept.Graphics.Shaders.v12.dll", True, "12.0.520.0", #8/13/2019 2:09:00 PM#)

            .Add("devDept.Eyeshot.Control.Wpf.v2020.dll", True, "2020.2.264.0", #6/1/2020 1:44:00 PM#)
            .Add("devDept.Eyeshot.Control.x86.Wpf.v2020.dll", True, "2020.2.264.0", #6/1/2020 1:44:00 PM#)
            .Add("devDept.Geometry.v2020.dll", True, "2020.2.264.0", #6/1/2020 1:44:00 PM#)
            .Add("devDept.Graphics.Wpf.v2020.dll", True, "2020.2.264.0", #6/1/2020 1:44:00 PM#)
            .Add("devDept.Graphics.Shaders.v2020.dll", True, "2020.2.264.0", #6/1/2020 1:44:00 PM#)
        End With
        ' These five names appear again in the CurrentFiles block directly below with a later
        ' version string. The same names are thus listed as obsolete at one version and current at
        ' another.
        With ObsoleteFiles
            .Add("devDept.Eyeshot.Control.Wpf.v2021.dll", True, "2021.2.453.0", #7/15/2021 7:30:00 AM#)
            .Add("devDept.Eyeshot.Control.x86.Wpf.v2021.dll", True, "2021.2.453.0", #7/15/2021 7:30:00 AM#)
            .Add("devDept.Geometry.v2021.dll", True, "2021.2.453.0", #7/15/2021 7:30:00 AM#)
            .Add("devDept.Graphics.Wpf.v2021.dll", True, "2021.2.453.0", #7/15/2021 7:30:00 AM#)
            .Add("devDept.Graphics.Shaders.v2021.dll", True, "2021.2.453.0", #7/15/2021 7:30:00 AM#)
        End With
        With CurrentFiles
            .Add("devDept.Eyeshot.Control.Wpf.v2021.dll", True, "2021.3.487.0", #9/1/2021 2:40:00 PM#)
            .Add("devDept.Eyeshot.Control.x86.Wpf.v2021.dll", True, "2021.3.487.0", #9/1/2021 2:40:00 PM#)
            .Add("devDept.Geometry.v2021.dll", True, "2021.3.487.0", #9/1/2021 2:40:00 PM#)
            .Add("devDept.Graphics.Wpf.v2021.dll", True, "2021.3.487.0", #9/1/2021 2:40:00 PM#)
            .Add("devDept.Graphics.Shaders.v2021.dll", True, "2021.3.487.0", #9/1/2021 2:40:00 PM#)
        End With
        ' This is the only block in the constructor whose Add calls pass False as the second
        ' argument; every other Add passes True.
        With CurrentFiles
            .Add("what3words.dotnet.wrapper.dll", False, "3.0.5.0", #1/23/2023 6:35:00 PM#)
            .Add("refit.dll", False, "6.0.24.20825", #2/23/2021 8:23:00 PM#)
            .Add("System.Text.Json.dll", False, "5.0.220.61120", #12/12/2020 2:42:00 AM#)
            .Add("System.Net.Http.Json.dll", False, "5.0.20.51904", #10/19/2020 7:43:00 PM#)
            .Add("System.Runtime.CompilerServices.Unsafe.dll", False, "5.0.20.51904", #10/19/2020 7:46:00 PM#)
            .Add("System.Buffers.dll", False, "4.6.28619.01", #2/19/2020 10:05:00 AM#)
            .Add("System.Memory.dll", False, "4.6.28619.01", #2/19/2020 10:05:00 AM#)
            .Add("System.Numerics.Vectors.dll", False, "4.6.26515.06", #5/15/2018 2:29:00 PM#)
            .Add("System.Threading.Tasks.Extensions.dll", False, "4.6.28619.01", #2/19/2020 10:05:00 AM#)
            .Add("System.ValueTuple.dll", False, "4.6.26515.06", #5/15/2018 2:29:00 PM#)
        End With
        ' The entries in this block share one timestamp, which groups them as a single set.
        ' CopyModules.dll comes back in later ObsoleteFiles blocks and once in CurrentFiles, each
        ' time with a different version string.
        With ObsoleteFiles
            .Add("CopyModules.dll", True, "20180627", #6/27/2018 8:30:00 PM#)
            .Add("libcrypto.dll", True, "20180627", #6/27/2018 8:30:00 PM#)
            .Add("sisl.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("ModelerGeometry_4.3_11.tx", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("RecomputeDimBlock_4.3_11.tx", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_AcisBuilder_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_Alloc_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_BrepBuilder_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_BrepRenderer_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_Br_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_DbRoot_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_Db_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_DynBlocks_4.3_11.tx", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_Ge_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_Gi_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_Gs_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_MgdBrep_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_Mgd_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_Root_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
            .Add("TD_SpatialIndex_4.3_11.dll", True, "4.3.2.0", #6/27/2018 8:30:00 PM#)
        End With
        ' Casing of names is not uniform across blocks. This block writes most names in upper
        ' case, while later blocks write some of the same base names in mixed case (TD_ZLIB.DLL
        ' here, TD_ZLIB.dll below). Search for names without regard to case when editing these
        ' lists.
        With ObsoleteFiles
            '20.11, 2019.5
            .Add("CopyModules.dll", True, "20190531", #5/31/2019 11:58:00 AM#)
            .Add("MODELERGEOMETRY_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("RECOMPUTEDIMBLOCK_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_ACISBUILDER_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_Alloc_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_BrepBuilder_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_BrepRenderer_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_Br_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_DbRoot_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_Db_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_DynBlocks_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_Ge_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_Gi_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_Gs_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_Root_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_SpatialIndex_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("ACCAMERA_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("ACIDVIEWOBJ_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("ACMPOLYGONOBJ15_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("ATEXT_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("ISM_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("ODBREPMODELER_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("ODOLEITEMHANDLER_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("ODPRCEXPORT_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("ODPRCMODULE_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("PCRE.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("PDFPUBLISH_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("PRC_SwigDbMgd.dll", True, "", #5/31/2019 11:58:00 AM#)
            .Add("PRC_SWIGDB_19.11_11.DLL", True, "20190531", #5/31/2019 11:58:00 AM#)
            .Add("RASTERPROCESSOR_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("RTEXT_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("RXRASTERSERVICES_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("SCENEOE_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_3DSOLIDHISTORY_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_AVE_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_BREPBUILDERFILLER_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_DBCORE_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_DBENTITIES_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_DBIO_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_PDFEXPORT_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_PDFTOOLKIT_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_SwigCoreMgd.dll", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_SWIGCORE_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_SwigDbMgd.dll", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_SWIGDB_19.11_11.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("TD_TF_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
            .Add("TD_ZLIB.DLL", True, "19.11.0.0", #5/31/2019 11:58:00 AM#)
            .Add("WINOPENGL_19.11_11.TXV", True, "", #5/31/2019 11:58:00 AM#)
            .Add("WIPEOUT_19.11_11.TX", True, "", #5/31/2019 11:58:00 AM#)
        End With
        ' Two CopyModules.dll entries are added back to back, each with its own version string and
        ' timestamp, so both retired builds are listed under one name.
        With ObsoleteFiles
            '20.13
            .Add("CopyModules.dll", True, "20190813", #8/13/2019 2:09:00 PM#)
            '20.2     
            .Add("CopyModules.dll", True, "20200601", #6/1/2020 1:42:00 PM#)
        End With
        ' Several names that carry no version tag in the file name, such as PRC_SwigDbMgd.dll,
        ' TD_ZLIB.dll and oless.dll, appear here at one version string. They appear again in the
        ' CurrentFiles block below at another.
        With ObsoleteFiles
            '21.3 '21.4
            .Add("CopyModules.dll", True, "20210715", #7/15/2021 3:24:00 PM#)
            .Add("PRC_SwigDbMgd.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_SwigCoreMgd.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_SwigDbMgd.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_ZLIB.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("DWFCORE.DLL", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("DWFTOOLKIT.DLL", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_SwigPublishMgd.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("W3DTK.DLL", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("WHIPTK.DLL", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("oless.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)

            .Add("TD_Alloc_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_ACISBUILDER_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_BrepBuilder_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_BrepRenderer_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_Br_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_DbRoot_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_Db_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_DynBlocks_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_Ge_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_Gi_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_Gs_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_Root_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_SpatialIndex_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("ACCAMERA_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("ACIDVIEWOBJ_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("ACMPOLYGONOBJ15_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("ATEXT_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("ISM_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("ODBREPMODELER_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("ODPRCMODULE_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("PDFPUBLISH_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("PRC_SWIGDB_21.4_14.dll", True, "20210715", #7/15/2021 7:28:00 AM#)
            .Add("RASTERPROCESSOR_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("RTEXT_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("RXRASTERSERVICES_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("SCENEOE_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_3DSOLIDHISTORY_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_AVE_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_DBCORE_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_DBENTITIES_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_DBIO_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_PDFEXPORT_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_PDFTOOLKIT_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_SWIGCORE_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_SWIGDB_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_TF_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("WINOPENGL_21.4_14.TXV", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("WIPEOUT_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)

            .Add("AcDbPointCloudObj_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("AcModelDocObj_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("AECIIB_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("AcDgnLS_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("AutoSurfServices_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("DbConstraints_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("MODELERGEOMETRY_21.4_14.TX", True, "", #7/15/2021 7:28:00 AM#)
            .Add("OdDwg2PrcExport_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("OdOleSsItemHandler_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("OdPrcBaseExport_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("OdPrcDumpModule_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("RcsFileServices_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("RECOMPUTEDIMBLOCK_21.4_14.TX", True, "", #7/15/2021 7:28:00 AM#)
            .Add("RxCommonDataAccess_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_BrepBuilderFiller_21.4_14.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
            .Add("TD_Sm_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TG_Db_21.4_14.tx", True, "", #7/15/2021 7:28:00 AM#)
            .Add("PLOTSETTINGSVALIDATOR_21.4_14.TX", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_DWF7IMPORT_21.4_14.TX", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_SWIGPUBLISH_21.4_14.DLL", True, "", #7/15/2021 7:28:00 AM#)
            .Add("TD_TFCORE_21.4_14.TX", True, "", #7/15/2021 7:28:00 AM#)
            .Add("THREADPOOL_21.4_14.TX", True, "", #7/15/2021 7:28:00 AM#)
            .Add("PCRE.dll", True, "21.4.0.0", #7/15/2021 7:28:00 AM#)
        End With

        ' This is the largest CurrentFiles block. Most of its names carry the 22.7_14 tag in the
        ' file name, and many counterparts with other tags sit in the ObsoleteFiles blocks above.
        With CurrentFiles
            '22.7
            .Add("ACCAMERA_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("AcDbPointCloudObj_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("AcDgnLS_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("AcIdViewObj_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("AcModelDocObj_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("AcMPolygonObj15_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("AECIIB_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("AutoSurfServices_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("ATEXT_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            ' CopyModules.dll is listed several times in ObsoleteFiles; this is its only
            ' CurrentFiles entry, set apart by its version string and timestamp.
            .Add("CopyModules.dll", True, "20210901", #9/1/2021 2:38:00 PM#)
            .Add("DbConstraints_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("DWFCORE.DLL", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("DWFTOOLKIT.DLL", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("ISM_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("MODELERGEOMETRY_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("ODBREPMODELER_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("OdDwg2PrcExport_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("OdOleSsItemHandler_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("OdPrcBaseExport_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("OdPrcDumpModule_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("ODPrcModule_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("OdSwigPointCloud_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("OdSwigPointCloudMgd.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("oless.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("PDFPUBLISH_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("PLOTSETTINGSVALIDATOR_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("PRC_SWIGDB_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("PRC_SwigDbMgd.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("RASTERPROCESSOR_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("RcsFileServices_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("RECOMPUTEDIMBLOCK_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("RTEXT_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("RxCommonDataAccess_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("RXRASTERSERVICES_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("SCENEOE_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_3DSOLIDHISTORY_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_Alloc_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_ACISBUILDER_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_AVE_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_BrepBuilder_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_BrepRenderer_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_Br_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_DBCORE_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_DBENTITIES_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_DBIO_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_DbRoot_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_Db_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_DynBlocks_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_Ge_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_Gi_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_Gs_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_PDFExport_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_PDFToolkit_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_Root_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_SpatialIndex_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_STLExport_22.7_14.tx", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_SWIGCORE_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_SWIGDB_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_SwigCoreMgd.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_SwigDbMgd.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_SwigPublishMgd.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_TF_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_ZLIB.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_BrepBuilderFiller_22.7_14.dll", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_Sm_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TG_Db_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_DWF7IMPORT_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("TD_SWIGPUBLISH_22.7_14.DLL", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("TD_TFCORE_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("THREADPOOL_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
            .Add("W3DTK.DLL", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("WHIPTK.DLL", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("WINOPENGL_22.7_14.TXV", True, "22.7.0.0", #9/1/2021 2:38:00 PM#)
            .Add("WIPEOUT_22.7_14.TX", True, "", #9/1/2021 2:38:00 PM#)
        End With

        ' Handles one assembly outside the collections: if it is still present under EH.AppPath,
        ' it is moved out of the way. The same file name is also an ObsoleteFiles entry. This step
        ' runs before Initialise, so the collections are initialised after the file has already
        ' been renamed or deleted.
        If IO.File.Exists(EH.AppPath & "\devDept.Geometry.v12.dll") Then
            ' If a .obsolete copy already exists, the original is deleted instead, because
            ' My.Computer.FileSystem.RenameFile throws an IOException when a file with the new
            ' name already exists. This lets the step run again on every start without failing.
            If IO.File.Exists(EH.AppPath & "\devDept.Geometry.v12.dll.obsolete") Then
                IO.File.Delete(EH.AppPath & "\devDept.Geometry.v12.dll")
            Else
                ' RenameFile takes only the new name, not a path, so the renamed file stays in the
                ' same folder as the original.
                My.Computer.FileSystem.RenameFile(EH.AppPath & "\devDept.Geometry.v12.dll", "devDept.Geometry.v12.dll.obsolete")
            End If
        End If

        ' Called only after every Add and the file handling above, so each collection is
        ' initialised with its complete list. Any entry added after these calls would arrive after
        ' initialisation.
        CurrentFiles.Initialise
        ' Both collections finish initialising before the shared constructor returns, and so
        ' before UpdateFiles can read UpdatesPending, call Update or start Delete.
        ObsoleteFiles.Initialise

    End Sub

    ''' <summary>
    ''' Initialisers for shared auto-properties run at the start of the shared constructor, ahead of
    ''' its body, so both collections exist before the Add calls use them. CurrentFiles is
    ''' constructed with False and ObsoleteFiles with True; that flag is the only difference in how
    ''' the two are created.
    ''' </summary>
    Public Shared ReadOnly Property CurrentFiles As CheckFileCollection = New CheckFileCollection(False)
    Public Shared ReadOnly Property ObsoleteFiles As CheckFileCollection = New CheckFileCollection(True)

End Class
