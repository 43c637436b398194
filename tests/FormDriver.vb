' Windows Forms under Mono is not thread-safe, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives a shown frmMain as a user does: reaches its controls by name and clicks its buttons,
''' answering each modal window that the click opens.
''' </summary>
Friend Module FormDriver

    ''' <summary>
    ''' Clicks the named button of form. Each modal window that opens is handed to answer, or closed
    ''' when there is none; the captions of the windows are returned in the order they opened.
    ''' </summary>
    Function Click(form As Form, buttonName As String, Optional answer As Action(Of Form) = Nothing) As List(Of String)
        Dim captions As New List(Of String)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each dialog As Form In Application.OpenForms
                        If dialog IsNot form AndAlso dialog.Visible Then
                            captions.Add(dialog.Text)
                            If answer Is Nothing Then dialog.Close() Else answer(dialog)
                            Exit For
                        End If
                    Next
                End Sub
            timer.Start()
            CType(form.Controls(buttonName), Button).PerformClick()
        End Using
        Return captions
    End Function

    ''' <summary>Answers a folder dialog by selecting folder, made under the Desktop, and pressing OK.</summary>
    Function ChooseFolder(folder As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim tree = dialog.Controls.OfType(Of TreeView)().Single()
                   tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(node) folder.Equals(node.Tag))
                   CType(dialog.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    ''' <summary>The text of a message box, which Mono's message box keeps in a private field.</summary>
    Function MessageOf(box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
    End Function

    ''' <summary>Makes a new empty folder under parent and returns its path.</summary>
    Function NewFolder(parent As String) As String
        Return Directory.CreateDirectory(Path.Combine(parent, "swimdb-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

End Module
