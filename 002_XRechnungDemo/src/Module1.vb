' Starts the demo and holds the helpers its forms share. Main calls DoInit first, because DoInit
' sets StartPath, which ShowXRechnung needs for the html output path and the default xml folder.
' Main then picks a form from the first command-line argument, or renders one invoice with no form
' at all. Both file dialogs return paths with "\" separators, so callers can split folder and name
' with InStrRev on "\". ShowXRechnung keeps the folder of the last file it opened in m_LastDir
' from one call to the next.
Option Explicit
Imports System.IO

Module Module1

    ''' <summary>
    ''' Always ends in "\", so subfolder names such as "data" or "xml\" can be appended directly.
    ''' </summary>
    Public StartPath As String
    ''' <summary>
    ''' Folder of the last visualised file, with its trailing "\". It stays empty until the first
    ''' ShowXRechnung call, which then defaults it to StartPath &amp; "xml\".
    ''' </summary>
    Private m_LastDir As String

    Public Sub Main(ByVal args() As String)

        Application.EnableVisualStyles()
        DoInit()

        ' The mode is matched case-insensitively, so "CHECK" selects "check". With no argument or
        ' an unknown one, the creation form opens.
        Select Case If(args.Length > 0, LCase(args(0)), "")
            Case "zugferd"
                Application.Run(New frmZUGFeRD)
            Case "check"
                Application.Run(New frmCheckZUGFeRD)
            Case "show"
                ' Without a second argument, "" is passed and ShowXRechnung asks with a dialog. No
                ' form is run in this mode, so Main ends once the page is shown.
                ShowXRechnung(If(args.Length > 1, Replace(args(1), "/", "\"), "")) ' Pfad mit "\" wie aus OpenFileDlg
            Case Else
                Application.Run(New frmXRCreate)
        End Select

    End Sub

    Public Sub DoInit()

        Dim sInit As String
        Dim x As norteRex.XRechnung

        StartPath = Application.StartupPath & "\"

        sInit = "DEMO"
        ' An XRechnung is constructed once with the init string and released at once; nothing of
        ' it is kept.
        x = New norteRex.XRechnung(sInit)
        x = Nothing

        ' ShowXRechnung reads from the "xml" folder by default and writes its pages into "html".
        If Not Directory.Exists(StartPath & "data") Then Directory.CreateDirectory(StartPath & "data")
        If Not Directory.Exists(StartPath & "xml") Then Directory.CreateDirectory(StartPath & "xml")
        If Not Directory.Exists(StartPath & "html") Then Directory.CreateDirectory(StartPath & "html")

    End Sub

    ''' <summary>
    ''' Returns the chosen path, or "" on cancel; callers test Len for zero. FilterIndex 1
    ''' preselects the first filter pair.
    ''' </summary>
    Public Function OpenFileDlg(ByVal sTitle As String, _
             ByVal sFilename As String, _
             ByVal sInitDir As String, _
             ByVal sFilter As String, _
             ByVal sExt As String) As String

        Dim x As OpenFileDialog

        x = New OpenFileDialog

        With x

            .Title = sTitle
            .InitialDirectory = sInitDir
            .FileName = sFilename
            .DefaultExt = sExt
            .Filter = sFilter  'Filter : Text (*.txt)|*.txt|All files (*.*)|*.*
            .FilterIndex = 1

            If .ShowDialog = DialogResult.OK Then
                Return Replace(.FileName, "/", "\") ' Mono: Pfad mit "\" wie unter Windows
            Else
                Return ""
            End If

        End With

    End Function

    ''' <summary>
    ''' Same contract as OpenFileDlg, but OverwritePrompt makes the user confirm before an existing
    ''' file is chosen.
    ''' </summary>
    Public Function SaveFileDlg(ByVal sTitle As String, _
                                ByVal sFilename As String, _
                                ByVal sInitDir As String, _
                                ByVal sFilter As String, _
                                ByVal sExt As String) As String

        Dim x As SaveFileDialog

        x = New SaveFileDialog

        With x

            .Title = sTitle
            .InitialDirectory = sInitDir
            .FileName = sFilename
            .DefaultExt = sExt
            .Filter = sFilter  'Filter: Text (*.txt)|*.txt|All files (*.*)|*.*
            .FilterIndex = 1
            .OverwritePrompt = True

            If .ShowDialog = DialogResult.OK Then
                Return Replace(.FileName, "/", "\") ' Mono: Pfad mit "\" wie unter Windows
            Else
                Return ""
            End If

        End With

    End Function

    Public Sub ShowXRechnung(Optional ByVal sFile As String = "")

        Dim sHtmlFile As String
        Dim x As norteRex.XRechnung

        If Len(m_LastDir) = 0 Then m_LastDir = StartPath & "xml\"

        If Len(sFile) = 0 Then
            sFile = OpenFileDlg("XRechnung visualisieren", "", m_LastDir, _
                    "XRechnung (*.xml)|*.xml", ".xml")
            If Len(sFile) = 0 Then Exit Sub

        End If

        ' The page takes the source file name with ".xml" replaced case-insensitively. For
        ' example, "C:\in\Rech1.XML" gives StartPath & "html\Rech1.html".
        sHtmlFile = StartPath & "html\" & _
                    Replace(Mid(sFile, InStrRev(sFile, "\") + 1), ".xml", ".html", , , CompareMethod.Text)
        ' Keeps the folder with its trailing "\" for the next dialog. A path without "\" yields
        ' "".
        m_LastDir = Left(sFile, InStrRev(sFile, "\"))

        x = New norteRex.XRechnung
        ' Only a True result opens the page; otherwise the object's ErrCode and ErrText are shown.
        If x.ShowXRechnung(sFile, sHtmlFile, "", True) Then
            Try
                Process.Start(sHtmlFile)
            Catch ex As System.ComponentModel.Win32Exception
                ' Mono öffnet Dokumente nicht ("Access denied"); die Seite bleibt in html\ stehen.
            End Try

        Else
            MsgBox("Fehler beim Visualisieren der XRechnung!" & vbNewLine & _
                    "ErrCode: " & x.ErrCode.ToString & vbNewLine & x.ErrText, MsgBoxStyle.Exclamation)

        End If

    End Sub

    ''' <summary>
    ''' Replaces every character listed in badChars, including "[", "]" and "^", with "_". For
    ''' example, "Re:1/[a]" becomes "Re_1__a_".
    ''' </summary>
    Public Function CleanFilename(ByVal sFile As String) As String

        Const badChars As String = "[\\/:?*^""<>|]"
        Dim i As Long

        For i = 1 To Len(badChars)
            If InStr(sFile, Mid(badChars, i, 1), CompareMethod.Binary) > 0 Then
                sFile = Replace(sFile, Mid(badChars, i, 1), "_")
            End If
        Next i

        Return sFile

    End Function

End Module
