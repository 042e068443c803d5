Imports System.Reflection

''' <summary>
''' Runs proExamCheck's Main in a process of its own (started by ProcessHost beside the program, see
''' ProExamCheckRunner.Shows) and prints what its windows show, as a user reads them: the text of
''' each message box, which is then answered with OK, and the rows of a form's list, after which
''' the process ends.
''' </summary>
Public Module WindowReader
    Public Sub PrintWindows(ByVal sArgs() As String)
        Dim lvSeen As New HashSet(Of Form)
        Dim objTimer As New Threading.Timer(Sub()
                                                For Each objForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                                    Dim objText As FieldInfo = objForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                                    Dim objList As ListView = FindList(objForm)
                                                    If Not objForm.IsHandleCreated OrElse (objText Is Nothing AndAlso (objList Is Nothing OrElse objList.Items.Count = 0)) Then Continue For
                                                    SyncLock lvSeen
                                                        If Not lvSeen.Add(objForm) Then Continue For
                                                    End SyncLock
                                                    objForm.BeginInvoke(Sub() Print(objForm, objText, objList))
                                                Next
                                            End Sub, Nothing, 300, 300)
        modPublic.Main(sArgs)
        GC.KeepAlive(objTimer)
    End Sub

    Private Sub Print(ByVal objForm As Form, ByVal objText As FieldInfo, ByVal objList As ListView)
        If objText IsNot Nothing Then
            Console.WriteLine(objText.GetValue(objForm))
            Console.Out.Flush()
            objForm.DialogResult = DialogResult.OK
            Return
        End If
        For Each objItem As ListViewItem In objList.Items
            Console.WriteLine(String.Join(" ", objItem.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text)).Trim())
        Next
        Console.Out.Flush()
        Environment.Exit(0)
    End Sub

    Private Function FindList(ByVal objControl As Control) As ListView
        If TypeOf objControl Is ListView Then Return objControl
        For Each objChild As Control In objControl.Controls
            Dim objList As ListView = FindList(objChild)
            If objList IsNot Nothing Then Return objList
        Next
        Return Nothing
    End Function
End Module
