Imports System.Reflection

''' <summary>
''' Drives the program as a person would: answers each modal dialog in turn, reaches private
''' fields and works in a fresh copy of the FS2004 stand-in.
''' </summary>
Module Ui

    ''' <summary>
    ''' Runs the action while a timer answers every modal dialog that it opens, in order: a
    ''' DialogResult closes a message box with that result, a string is the folder chosen in a
    ''' folder dialog. A dialog beyond the answers is cancelled. Returns what each message box
    ''' said, as "caption: text".
    ''' </summary>
    Function Answer(ByVal action As Action, ByVal ParamArray answers As Object()) As List(Of String)
        Dim said As New List(Of String)
        Dim queue As New Queue(Of Object)(answers)
        Dim done As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 20}
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso done.Add(f)).ToList()
                                       Dim reply As Object = If(queue.Count > 0, queue.Dequeue(), DialogResult.Cancel)
                                       Dim owner As Object = Field(form, "owner")
                                       If TypeOf owner Is FolderBrowserDialog AndAlso TypeOf reply Is String Then
                                           CType(owner, FolderBrowserDialog).SelectedPath = CStr(reply)
                                           reply = DialogResult.OK
                                       ElseIf owner Is Nothing Then
                                           said.Add(form.Text & ": " & CStr(Field(form, "msgbox_text")))
                                       End If
                                       form.DialogResult = CType(reply, DialogResult)
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Assert.Empty(queue)
        Return said
    End Function

    ''' <summary>
    ''' A private field of the object, or of one of its base classes; Nothing where there is none.
    ''' </summary>
    Function Field(ByVal o As Object, ByVal name As String) As Object
        Dim t As Type = o.GetType()
        While t IsNot Nothing
            Dim found As FieldInfo = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
            If found IsNot Nothing Then Return found.GetValue(o)
            t = t.BaseType
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' A fresh copy of stubs/FS2004 in a temporary folder.
    ''' </summary>
    Function CopyOfFs2004() As String
        Dim stubs As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(stubs, "stubs", "FS2004"))
            stubs = Path.GetDirectoryName(stubs)
        End While
        stubs = Path.Combine(stubs, "stubs", "FS2004")
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        For Each file As String In Directory.GetFiles(stubs, "*", SearchOption.AllDirectories)
            Dim copy As String = root & file.Substring(stubs.Length)
            Directory.CreateDirectory(Path.GetDirectoryName(copy))
            IO.File.Copy(file, copy)
        Next
        Return root
    End Function
End Module
