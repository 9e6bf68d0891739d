Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

Public Class CleanTests

    ' The component's name, as Form1.vb tests top-level key names for it.
    Private Shared Function ComponentName() As String
        ' The test project must embed Form1.vb as a manifest resource under exactly this name for
        ' the component name to be read from it.
        Using source As New StreamReader(GetType(CleanTests).Assembly.GetManifestResourceStream("Form1.vb"))
            Return Regex.Match(source.ReadToEnd(), "InStr\(rootKeyName, ""([^""]+)""").Groups(1).Value
        End Using
    End Function

    Private Shared Sub Add(path As String, Optional value As String = Nothing)
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(path)
            If value IsNot Nothing Then key.SetValue("", value)
        End Using
    End Sub

    Private Shared Function SubKeys(path As String) As String()
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(path)
            ' Names are lowercased and sorted so the assertions do not depend on key-name case or
            ' enumeration order.
            Return key.GetSubKeyNames().Select(Function(n) n.ToLowerInvariant()).OrderBy(Function(n) n).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub StartDeletesTheComponentsKeysAndKeepsTheRest()
        ' Mono's registry reads this path once, when it is first used in the process.
        Dim store As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", store)
        Dim name As String = ComponentName()
        Assert.NotEqual("", name)
        Try
            ' These four keys are tied to the component by its ProgID, its CLSID's default value,
            ' or a TypeLib description, and the assertions expect the first three groups to be
            ' gone.
            Add(name & ".Application\CLSID", "{00000000-0000-0000-0000-000000000001}")
            Add("CLSID\{00000000-0000-0000-0000-000000000001}", name & ".Application")
            Add("CLSID\{00000000-0000-0000-0000-000000000001}\InprocServer32", "x.dll")
            Add("TypeLib\{00000000-0000-0000-0000-000000000011}\1.0", name & " Library")
            Add("Other.Application\CLSID", "{00000000-0000-0000-0000-000000000002}")
            Add("CLSID\{00000000-0000-0000-0000-000000000002}", "Other.Application")
            Add("CLSID\{00000000-0000-0000-0000-000000000003}")
            Add("TypeLib\{00000000-0000-0000-0000-000000000012}\1.0", "Other Library")
            Add("TypeLib\{00000000-0000-0000-0000-000000000013}\2.0", name & " Library")

            Dim answered As Integer = 0
            Using answer As New Timer With {.Interval = 200}
                AddHandler answer.Tick, Sub()
                                            ' ToArray takes a snapshot because closing a form
                                            ' changes Application.OpenForms during enumeration.
                                            For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                                box.Close()
                                                answered += 1
                                            Next
                                        End Sub
                answer.Start()
                Using form As New BA_Clean_COM_Registry.Form1()
                    form.SearchRegistryKeyAndDelete()
                End Using
            End Using

            ' Exactly one window must have been open across all ticks.
            Assert.Equal(1, answered)
            Assert.Equal({"clsid", "other.application", "typelib"}, SubKeys(""))
            Assert.Equal({"{00000000-0000-0000-0000-000000000002}", "{00000000-0000-0000-0000-000000000003}"}, SubKeys("CLSID"))
            Assert.Equal({"{00000000-0000-0000-0000-000000000012}", "{00000000-0000-0000-0000-000000000013}"}, SubKeys("TypeLib"))
        Finally
            Directory.Delete(store, True)
        End Try
    End Sub

End Class
