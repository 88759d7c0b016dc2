'find the version no. by typing in femap: feAppVersion(nMajor, nMinor, sVersion) in the VBA toolbar
Module Module1
    Public Sub Main()
        'In ToolbarInstall project this sub is renamed main because of O/S list
        'In FEMAPTotoolInstaller this source is targetsub
        Dim femapApp As femap.model
        ' GetObject with no path attaches to a Femap instance that is already running and does not
        ' start a new one. If no instance is registered, the call raises an error and nothing
        ' below runs.
        femapApp = GetObject(, "femap.model")
        ' Every per-command array is sized from this count. To add a tool, raise the count and
        ' fill one slot in each array at the same index.
        Const nCmds As Long = 16
        ' The arrays are parallel by index. Entry m of vCmdList, aCmds, aBmps, aHints and aDetails
        ' all describe the same toolbar button: its command name, program path, icon, short hint
        ' and longer detail text.
        Dim aCmds(nCmds - 1) As String
        Dim vCmdList(nCmds - 1) As String
        ' vBMPList(m) is passed to feAddToolbarUserCommand. The bitmap and title calls then use it
        ' to address the button, so it is expected to hold the button's ID after that call.
        Dim vBMPList(nCmds - 1) As Long
        Dim aBmps(nCmds - 1) As String
        Dim aHints(nCmds - 1) As String
        Dim aDetails(nCmds - 1) As String
        Dim nret As Object
        Dim nvis As Long
        nvis = femapApp.feAppVisible(True) 'make Femap opened invisible in the background visible
        Dim dir As String
        Dim FileSystemObject As Object, dfolder As Object
        Dim targetdir As String
        Dim sourcedir As String
        Dim flag As Boolean
        ' With flag True, the installer uses the .bas scripts, installs misesbeamintern under the
        ' name misesbeam, and sets Femap's startup-program preferences at the end. With flag
        ' False, it installs the .exe builds and leaves those preferences alone.
        flag = False 'This flag can be set to True for testing
        Dim extention As String
        Dim nBMP As Long

        ' Both branches set nBMP, the loop count for registration, to nCmds. It must not exceed
        ' nCmds, or the loop indexes past the arrays.
        If flag Then
            'use the bas file:
            extention = ".bas"
            nBMP = nCmds
        Else
            'use the exe file:
            extention = ".exe"
            nBMP = nCmds
        End If
        dfolder = Nothing 'initialize

        ' Read toolbar command list file (in Femap .exe directory)
        targetdir = femapApp.ExePath & "femtotools\" 'destination folder

        sourcedir = "\\fileserver.example/share/api/tools/" 'for copy
        sourcedir = "" 'if each file needs at least 1 connection
        ' All copying and folder checks below go through this late-bound
        ' Scripting.FileSystemObject.
        FileSystemObject = CreateObject("Scripting.FileSystemObject")
        dfolder = FileSystemObject.GetFolder(".")
        ' The source folder is the process's current directory, so the installer must be started
        ' from the folder that holds the tool files. GetAbsolutePathName returns no trailing
        ' separator, hence the added backslash. For example, C:\inst becomes C:\inst\, and
        ' snaportho.exe is then read from C:\inst\snaportho.exe.
        sourcedir = FileSystemObject.GetAbsolutePathName(".") + "\"
        ' CreateFolder makes only the last level of the path, so the Femap ExePath folder must
        ' already exist. The check skips creation when the folder is already there from an earlier
        ' install.
        If Not FileSystemObject.FolderExists(targetdir) Then 'check if folder exists
            FileSystemObject.CreateFolder(targetdir)
        End If

        'copy all list files (empty)
        FileSystemObject.copyfile(sourcedir & "snaportho" & extention, targetdir & "snaportho" & extention)
        ' FileSystemObject.CopyFile overwrites existing targets by default, so re-running the
        ' installer refreshes the installed files. A missing source file raises an error and ends
        ' the install before any command is registered.
        FileSystemObject.copyfile(sourcedir & "direction" & extention, targetdir & "direction" & extention)
        FileSystemObject.copyfile(sourcedir & "dircenter" & extention, targetdir & "dircenter" & extention)
        FileSystemObject.copyfile(sourcedir & "solidgroup" & extention, targetdir & "solidgroup" & extention)
        FileSystemObject.copyfile(sourcedir & "nodemesher" & extention, targetdir & "nodemesher" & extention)
        FileSystemObject.copyfile(sourcedir & "platestress" & extention, targetdir & "platestress" & extention)
        ' In test mode the file is copied under the plain misesbeam name. As a result, aCmds(6)
        ' below points to the same target path in both modes.
        If flag Then
            FileSystemObject.copyfile(sourcedir & "misesbeamintern" & extention, targetdir & "misesbeam" & extention)
        Else
            FileSystemObject.copyfile(sourcedir & "misesbeam" & extention, targetdir & "misesbeam" & extention)
        End If

        FileSystemObject.copyfile(sourcedir & "beamer" & extention, targetdir & "beamer" & extention)
        FileSystemObject.copyfile(sourcedir & "nodeextrude" & extention, targetdir & "nodeextrude" & extention)
        FileSystemObject.copyfile(sourcedir & "stiffener" & extention, targetdir & "stiffener" & extention)
        FileSystemObject.copyfile(sourcedir & "modelbox" & extention, targetdir & "modelbox" & extention)
        FileSystemObject.copyfile(sourcedir & "prevgroup" & extention, targetdir & "prevgroup" & extention)
        FileSystemObject.copyfile(sourcedir & "nextgroup" & extention, targetdir & "nextgroup" & extention)
        FileSystemObject.copyfile(sourcedir & "elemfix" & extention, targetdir & "elemfix" & extention)
        FileSystemObject.copyfile(sourcedir & "platesizer" & extention, targetdir & "platesizer" & extention)
        FileSystemObject.copyfile(sourcedir & "patompa" & extention, targetdir & "patompa" & extention)
        ' The icon files do not depend on the extension switch, so both modes install the same
        ' bitmap set.
        FileSystemObject.copyfile(sourcedir & "snaportho.bmp", targetdir & "snaportho.bmp")
        FileSystemObject.copyfile(sourcedir & "direction.bmp", targetdir & "direction.bmp")
        FileSystemObject.copyfile(sourcedir & "dircenter.bmp", targetdir & "dircenter.bmp")
        FileSystemObject.copyfile(sourcedir & "solidgroup.bmp", targetdir & "solidgroup.bmp")
        FileSystemObject.copyfile(sourcedir & "nodemesher.bmp", targetdir & "nodemesher.bmp")
        FileSystemObject.copyfile(sourcedir & "platestress.bmp", targetdir & "platestress.bmp")
        FileSystemObject.copyfile(sourcedir & "misesbeam.bmp", targetdir & "misesbeam.bmp")
        FileSystemObject.copyfile(sourcedir & "beamer.bmp", targetdir & "beamer.bmp")
        FileSystemObject.copyfile(sourcedir & "nodeextrude.bmp", targetdir & "nodeextrude.bmp")
        FileSystemObject.copyfile(sourcedir & "stiffener.bmp", targetdir & "stiffener.bmp")
        FileSystemObject.copyfile(sourcedir & "modelbox.bmp", targetdir & "modelbox.bmp")
        FileSystemObject.copyfile(sourcedir & "prevgroup.bmp", targetdir & "prevgroup.bmp")
        FileSystemObject.copyfile(sourcedir & "nextgroup.bmp", targetdir & "nextgroup.bmp")
        FileSystemObject.copyfile(sourcedir & "elemfix.bmp", targetdir & "elemfix.bmp")
        FileSystemObject.copyfile(sourcedir & "platesizer.bmp", targetdir & "platesizer.bmp")
        FileSystemObject.copyfile(sourcedir & "patompa.bmp", targetdir & "patompa.bmp")

        ' Only the index pairing across the arrays matters here, not the order of the copy calls
        ' above. Index 11 is nextgroup and index 12 is previousgroup, matching aCmds(11) and
        ' aCmds(12).
        vCmdList(0) = "orthosnap"
        vCmdList(1) = "direction"
        vCmdList(2) = "dircenter"
        vCmdList(3) = "solidgroup"
        vCmdList(4) = "nodemesher"
        vCmdList(5) = "globalplatestresser"
        vCmdList(6) = "misesbeam"
        vCmdList(7) = "beamer"
        vCmdList(8) = "extrudenode"
        vCmdList(9) = "stiffener"
        vCmdList(10) = "modelboxcheck"
        vCmdList(11) = "nextgroup"
        vCmdList(12) = "previousgroup"
        vCmdList(13) = "elementfix"
        vCmdList(14) = "platesizer"
        vCmdList(15) = "patompa"
        ' These paths point at the copies in targetdir, so each registered command runs the
        ' installed file rather than the one in the source folder.
        aCmds(0) = targetdir & "snaportho" & extention
        aCmds(1) = targetdir & "direction" & extention
        aCmds(2) = targetdir & "dircenter" & extention
        aCmds(3) = targetdir & "solidgroup" & extention
        aCmds(4) = targetdir & "nodemesher" & extention
        aCmds(5) = targetdir & "platestress" & extention
        aCmds(6) = targetdir & "misesbeam" & extention

        aCmds(7) = targetdir & "beamer" & extention
        aCmds(8) = targetdir & "nodeextrude" & extention
        aCmds(9) = targetdir & "stiffener" & extention
        aCmds(10) = targetdir & "modelbox" & extention
        aCmds(11) = targetdir & "nextgroup" & extention
        aCmds(12) = targetdir & "prevgroup" & extention
        aCmds(13) = targetdir & "elemfix" & extention
        aCmds(14) = targetdir & "platesizer" & extention
        aCmds(15) = targetdir & "patompa" & extention
        ' Each icon path is attached to the button at the same index through
        ' feSetToolbarCommandBitmap in the loop below.
        aBmps(0) = targetdir & "snaportho.bmp" '32 x 16
        aBmps(1) = targetdir & "direction.bmp"
        aBmps(2) = targetdir & "dircenter.bmp"
        aBmps(3) = targetdir & "solidgroup.bmp"
        aBmps(4) = targetdir & "nodemesher.bmp"
        aBmps(5) = targetdir & "platestress.bmp"
        aBmps(6) = targetdir & "misesbeam.bmp"
        aBmps(7) = targetdir & "beamer.bmp"
        aBmps(8) = targetdir & "nodeextrude.bmp"
        aBmps(9) = targetdir & "stiffener.bmp"
        aBmps(10) = targetdir & "modelbox.bmp"
        aBmps(11) = targetdir & "nextgroup.bmp"
        aBmps(12) = targetdir & "prevgroup.bmp"
        aBmps(13) = targetdir & "elemfix.bmp"
        aBmps(14) = targetdir & "platesizer.bmp"
        aBmps(15) = targetdir & "patompa.bmp"

        aHints(0) = "Snapt view naar dichtstbijzijnde orthogonale aanzicht."
        aHints(1) = "Flipt de plaatelementen in de richting van de gekozen vector."
        aHints(2) = "Flipt de richting van plaatelementen in de richting van de vector die wijst van het gekozen punt naar het element. "
        aHints(3) = "Groept alle geometrie die aan de te selecteren solids vastzit."
        aHints(4) = "Legt een platen mesh tussen de te selecteren knopen."
        aHints(5) = "Laat plaatspanningen in globale richtingen zien"
        aHints(6) = "Maximale waarde van Max en Min Stress in Beams, zie messages."

        aHints(0) = "Snaps view to nearest orthogonal view."
        aHints(1) = "Flips shell elements in the direction of the chosen vector."
        aHints(2) = "Flips shell elements in the direction of the vector from a selected point to the elements"
        aHints(3) = "Groups to solids associated surfaces, curves and points with specified solids."
        aHints(4) = "Creates a shell mesh between selected nodes."
        aHints(5) = "Shows plate stresses in global directions"
        aHints(6) = "Maximum absolute value of Max and Min stresses in Beams, see messages."
        aHints(7) = "Changes the view in a setting suitable when using a beamer."
        aHints(8) = "Creates line elements by extruding nodes in a certain direction."
        aHints(9) = "Creates beam elements along selected nodes."

        aHints(10) = "Checks if the model is in the +/-500 box."
        aHints(11) = "Switches to next group."
        aHints(12) = "Switches to previous group."
        aHints(13) = "Fixes plate elements with double nodes in connectivity."
        aHints(14) = "Determines ideal element sizes of plate elements in vibration analysis"
        aHints(15) = "Divides all stress values by 1.000.000 to get MPa"

        ' Each detail text starts as a copy of its hint. Only indexes 9 and 10 receive extra
        ' sentences.
        aDetails(0) = aHints(0)
        aDetails(1) = aHints(1)
        aDetails(2) = aHints(2)
        aDetails(3) = aHints(3)
        aDetails(4) = aHints(4)
        aDetails(5) = aHints(5)
        aDetails(6) = aHints(6)
        aDetails(7) = aHints(7)
        aDetails(8) = aHints(8)
        ' The appended text starts with a space so it reads as a second sentence. Detail 9 becomes
        ' "Creates beam elements along selected nodes. Y direction of beam is in the current view
        ' outward of screen."
        aDetails(9) = aHints(9) & " Y direction of beam is in the current view outward of screen."

        ' The same pattern applies here: the hint for index 10 is followed by a space and the
        ' explanation of the coordinate box limit.
        aDetails(10) = aHints(10) & " The internal engine of Parasolid requires all positions be in a box of +/- 500. If you have entities outside of this box, Parasolid cannot perform operations on them."
        aDetails(11) = aHints(11)
        aDetails(12) = aHints(12)
        aDetails(13) = aHints(13)
        aDetails(14) = aHints(14)
        aDetails(15) = aHints(15)


        ' Deleting the femtools toolbar before adding it lets the installer run again without
        ' leaving an older toolbar beside the new one. The result only goes into nret, so a
        ' toolbar that does not exist yet does not stop the run.
        nret = femapApp.feDeleteToolbar("femtools")          ' add a toolbar needed for call backs
        nret = femapApp.feAddToolbar("femtools", 0)

        Dim m As Long
        ' nBMP equals nCmds in both branches, so every slot from 0 to 15 is registered. For m = 0
        ' the loop registers the command orthosnap with targetdir\snaportho plus the extension and
        ' the icon snaportho.bmp.
        For m = 0 To nBMP - 1
            ' Removing the command first means a re-run replaces the registration of the same name
            ' instead of adding a second one.
            nret = femapApp.feDeleteUserCommand(vCmdList(m))     ' just in case it is there, delete it
            ' This registers the command name against its installed program path. The toolbar
            ' button added next refers to the command by this name.
            nret = femapApp.feAddUserCommand(vCmdList(m), aCmds(m), dir, "")
            ' This adds a button for the command to the femtools toolbar. The two calls that
            ' follow rely on vBMPList(m) to identify that button.
            nret = femapApp.feAddToolbarUserCommand("femtools", 1, vCmdList(m), "BMP(i)", vBMPList(m))
            nret = femapApp.feSetToolbarCommandBitmap(vBMPList(m), aBmps(m))

            ' The name and path of each command are echoed to Femap's message window, which gives
            ' a visible log of what was installed.
            nret = femapApp.feAppMessage(femap.zMessageColor.FCM_HIGHLIGHT, vCmdList(m))
            nret = femapApp.feAppMessage(femap.zMessageColor.FCM_HIGHLIGHT, aCmds(m))
            ' The short hint and the longer detail text go to the button that vBMPList(m)
            ' identifies, using the same index m as every other array.
            nret = femapApp.feSetToolbarCommandTitle("femtools", vBMPList(m), vCmdList(m), aHints(m), aDetails(m))
        Next m
        ' Femap is raised only after all buttons are registered. The success message then appears
        ' in a window the user can see.
        nret = femapApp.feAppBringToTop(True, 0)          ' bring up femap now so we can set the commands to be the start up programs
        nret = femapApp.feAppMessage(femap.zMessageColor.FCM_HIGHLIGHT, "Cyriza toolbar installed successfully.")
        ' Only test mode changes Femap's startup-program preferences. The exe install leaves the
        ' user's existing settings as they were.
        If flag Then
            femapApp.Pref_StartupProg = targetdir & "start.pro" 'zet femtools macro als startup  programma's in Femap.
            femapApp.Pref_RunProgNewModels = True
        End If


    End Sub   'Main
End Module
