''' <summary>
''' Loads a numbered translation file for a chosen language into two parallel arrays and sets form,
''' menu and control texts from it by number. InitLanguage must run first: it fills LangNumbers and
''' LangStrings from "Video Plugin_&lt;language&gt;.lan" in the startup folder, and falls back to
''' English when that file is missing. LoadString then scans those arrays for a number, and
''' LoadResStrings reads each control's Tag and passes it to LoadString.
''' </summary>
Module Language

    ''' <summary>
    ''' Filled from index 1 to TotalNrOfLines, and index 0 is never set; LangNumbers(i) is the
    ''' number whose text is LangStrings(i).
    ''' </summary>
    Private LangStrings() As String
    Private LangNumbers() As Long
    Private TotalNrOfLines As Long
    Private ToolID(150) As String

    Public Sub LoadResStrings(ByVal myObj As Object)

        ' Because the handler resumes at the next statement, any failing late-bound access, such
        ' as a control without a Controls or Tag member, is skipped and the loop carries on.
        On Error GoTo myError
        Dim ctlControl As Object
        Dim ctlCtrl As Object
        Dim ctlObject As Object
        Dim strCaption As String
        Dim strType As String

        If TypeOf myObj Is Form Then
            strCaption = LoadString(Val(myObj.Tag))
            ' A caption of "" or "0" leaves the form's current title; with Tag "12" the title
            ' becomes the text numbered 12.
            If (strCaption <> "") And (strCaption <> "0") Then myObj.Text = strCaption
            ctlControl = myObj.controls

            ' load form's menu text:
            If Not (myObj.menu Is Nothing) Then
                For Each ctlObject In myObj.menu.menuitems
                    ctlObject.text = LoadString(ctlObject.tag)
                Next
            End If

        Else
            ' Anything that is not a Form is iterated directly as a collection of controls.
            ctlControl = myObj
        End If

        ' Loop through all controls and set text/caption to 
        ' strings from the string table:
        For Each ctlObject In ctlControl
            strType = TypeName(ctlObject)
            With myObj
                ' And binds tighter than Or, so a control qualifies when its Tag is set and
                ' nonzero, or when its Tag is exactly "X"; "X" gives Val 0, so it is looked up as
                ' number 0.
                If (ctlObject.Tag <> Nothing) And (Val(ctlObject.tag) <> 0) Or (ctlObject.tag = "X") Then
                    Select Case strType
                        Case "MenuStrip"
                            ' A MenuStrip's items take their texts from their own Tags, and the
                            ' strip itself gets no text.
                            For Each ctlCtrl In ctlObject.items
                                ctlCtrl.text = LoadString(Val(ctlCtrl.tag))
                            Next
                        Case Else
                            ctlObject.Text = LoadString(Val(ctlObject.Tag))
                    End Select

                    ' Only direct children with a numeric Tag are set, each from its own Tag. Deeper
                    ' levels are not visited.
                    If Not (ctlObject.controls Is Nothing) Then
                        If ctlObject.controls.count > 0 Then
                            For Each ctlCtrl In ctlObject.controls
                                If Val(ctlCtrl.Tag) <> 0 Then ctlCtrl.Text = LoadString(ctlCtrl.Tag)
                            Next
                        End If
                    End If
                End If
            End With
        Next

        Exit Sub
myError:
        ' this is no error, just continue:
        Resume Next

    End Sub

    Public Sub InitLanguage(ByVal sLanguage As String)
        Dim errNr As Long
        Dim errStr As String
        On Error GoTo myError

        Const langPrefix As String = "Video Plugin_"
        Const langSuffix As String = ".lan"

        Dim fileName As String

        Dim aLine As String
        Dim str1 As String
        Dim numStr As String
        Dim Num As Long
        Dim ct As Long
        Dim endNr As Long
        Dim nrOfLinesInFile As Long
        Dim posOfSpace As Long

        Dim FirstTime As Boolean

        fileName = langPrefix + sLanguage + langSuffix

        ' zero out the langnumbers
        If TotalNrOfLines > 0 Then
            ' Clearing the old numbers means that if the new file cannot be read, LoadString no
            ' longer matches the previous language's numbers and returns "".
            For Num = 1 To TotalNrOfLines
                LangNumbers(Num) = 0
            Next Num
        End If

        ct = 0
        Dim sPath As String
        ' Adds one backslash unless StartupPath already ends with one, so the file is looked for
        ' directly in the startup folder.
        If Right(Application.StartupPath, 1) <> "\" Then
            sPath = System.Windows.Forms.Application.StartupPath + "\" + fileName
        Else
            sPath = System.Windows.Forms.Application.StartupPath + fileName
        End If

        If Not FirstTime Then
            ' The first pass only counts translation lines so the arrays can be sized before the
            ' second pass fills them; both passes use the same filter, so the count matches the
            ' number of entries filled.
            Dim sr0 As System.IO.StreamReader = Microsoft.VisualBasic.FileIO.FileSystem.OpenTextFileReader(sPath, System.Text.Encoding.Default)
            Do While sr0.EndOfStream <> True
                aLine = sr0.ReadLine

                ' Ignore all but translation lines
                If aLine <> "" And Left(aLine, 1) <> ";" And Left(aLine, 1) <> "#" Then
                    posOfSpace = InStr(1, aLine, " ")   ' first space delimits text from number.
                    If posOfSpace > 0 Then
                        nrOfLinesInFile = nrOfLinesInFile + 1
                    End If
                End If

            Loop

            sr0.Close()
            sr0 = Nothing

            Dim sr1 As System.IO.StreamReader = Microsoft.VisualBasic.FileIO.FileSystem.OpenTextFileReader(sPath, System.Text.Encoding.Default)

            TotalNrOfLines = nrOfLinesInFile

            ReDim LangStrings(TotalNrOfLines)
            ReDim LangNumbers(TotalNrOfLines)

            ' Read language file from disk and place in langstrings array

            ct = 0
            Do While sr1.EndOfStream <> True
                aLine = sr1.ReadLine

                ' Ignore all but translation lines
                If aLine <> "" And Left(aLine, 1) <> ";" And Left(aLine, 1) <> "#" Then
                    posOfSpace = InStr(1, aLine, " ")        ' first space delimits text from number.
                    If posOfSpace > 0 Then
                        ' numStr keeps the trailing space, and converting it to endNr raises error
                        ' 13 when the text before the first space is not a number, which the
                        ' handler reports with the line. For "105 Open file" the entry is number
                        ' 105 with text "Open file".
                        numStr = Left(aLine, posOfSpace)
                        endNr = numStr
                        ct = ct + 1
                        LangNumbers(ct) = endNr
                        str1 = Mid(aLine, posOfSpace + 1)
                        If str1 = "" Then
                            LangStrings(ct) = ""
                        Else
                            LangStrings(ct) = str1
                        End If
                    End If
                End If
            Loop

            sr1.Close()
            sr1 = Nothing

        End If

        Exit Sub

myError:
        errNr = Err.Number
        errStr = Err.Description
        Select Case errNr
            Case 13
                MsgBox("Initlanguage: " & errNr & " " & errStr & vbCrLf _
                       & "Caused when reading the following line: " & vbCrLf _
                       & aLine)
                Exit Sub
            ' Error 55 is ignored, and reading continues with the next statement.
            Case 55
                Resume Next

            Case 53
                ' When the English file itself is missing there is nothing to fall back to, so the
                ' error is shown and the arrays keep their earlier state.
                If UCase$(fileName) = UCase$(langPrefix & "ENGLISH" & langSuffix) Then
                    MsgBox("Initlanguage: " & errNr & " " & fileName & " " & errStr)
                Else
                    sLanguage = "English"
                    fileName = langPrefix + sLanguage + langSuffix

                    If Right(Application.StartupPath, 1) <> "\" Then
                        sPath = System.Windows.Forms.Application.StartupPath + "\" + fileName
                    Else
                        sPath = System.Windows.Forms.Application.StartupPath + fileName
                    End If

                    ' Resume re-runs the statement that failed, which now opens the English file
                    ' at the rebuilt sPath.
                    Resume
                End If
                FirstTime = True
                Exit Sub
            Case Else
                MsgBox("Initlanguage: " & errNr & " " & errStr)
                Exit Sub

        End Select

    End Sub

    Public Function LoadString(ByVal lngIdent As Long) As String

        Dim ctr As Long
        Dim myString As String
        myString = ""
        ' Comparing a Long with Nothing compares it with 0, so before any file has been loaded the
        ' result is always "".
        If TotalNrOfLines <> Nothing Then
            For ctr = 1 To TotalNrOfLines
                ' A linear scan that stops at the first match, so a number listed twice in the
                ' file resolves to its earliest line, and an unknown number gives "".
                If LangNumbers(ctr) = lngIdent Then
                    myString = LangStrings(ctr)
                    Exit For
                End If
            Next
        End If

        LoadString = myString

    End Function
End Module
