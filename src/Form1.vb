Imports Microsoft.Win32


Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        SearchRegistryKeyAndDelete()
    End Sub


    ''' <summary>
    ''' Clears HKEY_CLASSES_ROOT of the component. Top-level keys whose name contains
    ''' "BettingAssistantCom" are deleted whole. CLSID and TypeLib entries are deleted when a value
    ''' mentions that text.
    ''' </summary>
    Public Sub SearchRegistryKeyAndDelete()
        Dim rkall As RegistryKey
        Dim RegKey As RegistryKey = Registry.ClassesRoot
        Dim rkIN3 As RegistryKey
        Dim rkIN4 As RegistryKey
        Dim rkname() As String
        Dim ssel As String = ""
        Dim sSubKey() As String
        Dim sSubKey2() As String
        Dim names() As String
        Dim values() As String
        Dim names2() As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim values2() As Object
        ' Names are read once up front, so deleting keys inside the loop does not change which
        ' keys are visited.
        rkname = RegKey.GetSubKeyNames()
        If RegKey IsNot Nothing Then RegKey.Close()

        For k = 0 To rkname.Length - 1
            ssel = rkname(k)
            If InStr(ssel, "BettingAssistantCom", CompareMethod.Text) <> 0 Then
                System.Diagnostics.Trace.WriteLine("Deleting key:" & ssel)
                RegKey.DeleteSubKeyTree(ssel)
            End If


            If (StrComp(ssel, "CLSID", CompareMethod.Text) = 0 Or StrComp(ssel, "TypeLib", CompareMethod.Text) = 0) Then
                rkall = RegKey.OpenSubKey(ssel, True)
                Using rkall
                    sSubKey = rkall.GetSubKeyNames()
                    For i = 0 To sSubKey.Length - 1
                        rkIN3 = rkall.OpenSubKey(sSubKey(i))
                        names = rkIN3.GetValueNames()
                        ' With no values this gives an empty array, so the loops below do nothing.
                        ReDim values(names.Length - 1)
                        For j = 0 To names.Length - 1
                            Try
                                ' A value that cannot be turned into text is stored as "", which never
                                ' matches.
                                values(j) = rkIN3.GetValue(names(j)).ToString
                            Catch ex As Exception
                                values(j) = ""
                            End Try
                        Next
                        sSubKey2 = rkIN3.GetSubKeyNames()
                        If sSubKey2.Length > 0 And StrComp(ssel, "TypeLib", CompareMethod.Text) = 0 Then
                            ' Only the first version subkey is checked, and only when it is "1.0".
                            If sSubKey2(0) = "1.0" Then
                                rkIN4 = rkIN3.OpenSubKey(sSubKey2(0))
                                names2 = rkIN4.GetValueNames()
                                ReDim values2(names2.Length - 1)
                                For j = 0 To names2.Length - 1
                                    Try
                                        values2(j) = rkIN4.GetValue(names2(j)).ToString
                                    Catch ex As Exception
                                        values2(j) = ""
                                    End Try
                                Next
                                rkIN4.Close()
                                For j = 0 To values2.Length - 1
                                    If InStr(values2(j), "BettingAssistantCom") <> 0 Then
                                        System.Diagnostics.Trace.WriteLine("Deleting key:" & sSubKey(i))
                                        ' Passing False means no error when the key is already gone.
                                        ' One entry can match several values and be deleted again at
                                        ' the lower loop.
                                        rkall.DeleteSubKeyTree(sSubKey(i), False)
                                    End If
                                Next
                            End If
                        End If
                        rkIN3.Close()
                        For j = 0 To values.Length - 1

                            If InStr(values(j), "BettingAssistantCom") <> 0 Then
                                System.Diagnostics.Trace.WriteLine("Deleting key:" & sSubKey(i))
                                rkall.DeleteSubKeyTree(sSubKey(i), False)
                            End If
                        Next


                    Next
                End Using
            End If

        Next
        MsgBox("done")
    End Sub

End Class
