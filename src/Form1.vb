' Removes registry entries that mention BettingAssistantCom from HKEY_CLASSES_ROOT when Button1 is
' clicked. Top-level key names containing that text are deleted outright. Under CLSID and TypeLib,
' each entry's values are read as strings, and the whole entry is deleted when any value contains
' the text. For TypeLib the values of a first version subkey named 1.0 are checked as well. Each
' deletion is written to Trace output, and a message box reports completion.
Imports Microsoft.Win32


Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        SearchRegistryKeyAndDelete()
    End Sub


    Public Sub SearchRegistryKeyAndDelete()
        Dim sectionKey As RegistryKey
        Dim RegKey As RegistryKey = Registry.ClassesRoot
        Dim entryKey As RegistryKey
        Dim versionKey As RegistryKey
        Dim rootKeyNames() As String
        Dim rootKeyName As String = ""
        Dim entryNames() As String
        Dim versionNames() As String
        Dim names() As String
        Dim values() As String
        Dim versionValueNames() As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim versionValues() As Object
        ' The names are captured as an array first, so deleting keys inside the loop does not
        ' change the list being walked.
        rootKeyNames = RegKey.GetSubKeyNames()
        If RegKey IsNot Nothing Then RegKey.Close()

        For k = 0 To rootKeyNames.Length - 1
            rootKeyName = rootKeyNames(k)
            ' InStr returns a 1-based position or 0, so any nonzero result means the name contains
            ' the text, compared ignoring case.
            If InStr(rootKeyName, "BettingAssistantCom", CompareMethod.Text) <> 0 Then
                System.Diagnostics.Trace.WriteLine("Deleting key:" & rootKeyName)
                RegKey.DeleteSubKeyTree(rootKeyName)
            End If


            ' A key named CLSID or TypeLib, in any letter case, is searched one level deeper.
            If (StrComp(rootKeyName, "CLSID", CompareMethod.Text) = 0 Or StrComp(rootKeyName, "TypeLib", CompareMethod.Text) = 0) Then
                ' Opened writable because entries beneath it are deleted.
                sectionKey = RegKey.OpenSubKey(rootKeyName, True)
                Using sectionKey
                    entryNames = sectionKey.GetSubKeyNames()
                    For i = 0 To entryNames.Length - 1
                        entryKey = sectionKey.OpenSubKey(entryNames(i))
                        names = entryKey.GetValueNames()
                        ReDim values(names.Length - 1)
                        For j = 0 To names.Length - 1
                            Try
                                ' A value that fails to read or convert is stored as an empty
                                ' string, so it can never match.
                                values(j) = entryKey.GetValue(names(j)).ToString
                            Catch ex As Exception
                                values(j) = ""
                            End Try
                        Next
                        versionNames = entryKey.GetSubKeyNames()
                        If versionNames.Length > 0 And StrComp(rootKeyName, "TypeLib", CompareMethod.Text) = 0 Then
                            ' Only the first subkey name returned is examined, and only when it is
                            ' exactly 1.0.
                            If versionNames(0) = "1.0" Then
                                versionKey = entryKey.OpenSubKey(versionNames(0))
                                versionValueNames = versionKey.GetValueNames()
                                ReDim versionValues(versionValueNames.Length - 1)
                                For j = 0 To versionValueNames.Length - 1
                                    Try
                                        versionValues(j) = versionKey.GetValue(versionValueNames(j)).ToString
                                    Catch ex As Exception
                                        versionValues(j) = ""
                                    End Try
                                Next
                                versionKey.Close()
                                For j = 0 To versionValues.Length - 1
                                    ' This search uses the module's Option Compare setting; for
                                    ' "BettingAssistantComX" InStr returns 1, so the entry is
                                    ' deleted.
                                    If InStr(versionValues(j), "BettingAssistantCom") <> 0 Then
                                        System.Diagnostics.Trace.WriteLine("Deleting key:" & entryNames(i))
                                        ' Passing False means a missing key does not throw, so an
                                        ' entry matched by several values, or matched again below,
                                        ' is removed once and later attempts do nothing.
                                        sectionKey.DeleteSubKeyTree(entryNames(i), False)
                                    End If
                                Next
                            End If
                        End If
                        entryKey.Close()
                        For j = 0 To values.Length - 1

                            If InStr(values(j), "BettingAssistantCom") <> 0 Then
                                System.Diagnostics.Trace.WriteLine("Deleting key:" & entryNames(i))
                                sectionKey.DeleteSubKeyTree(entryNames(i), False)
                            End If
                        Next


                    Next
                End Using
            End If

        Next
        ' Shown after every root key has been checked.
        MsgBox("done")
    End Sub

End Class
