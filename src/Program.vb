''' <summary>
''' Starts the debug editor for the Visual Studio version given as the first argument, "7.1" when
''' there is none.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim version As String = If(args.Length > 0, args(0), "7.1")
        Dim form As New Form
        Dim editor As New MsDatEditor
        Dim loaded As Boolean
        editor.Dock = DockStyle.Fill
        form.Controls.Add(editor)
        AddHandler form.Load, Sub()
                                  Try
                                      editor.RefreshUI(version)
                                      loaded = True
                                  Catch ex As ApplicationException
                                      MessageBox.Show(form, ex.Message, "Debug editor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                  End Try
                              End Sub
        ' Keeps the Assemblies list for the next start.
        AddHandler form.FormClosed, Sub() If loaded Then editor.SaveSettings()
        Application.Run(form)
    End Sub
End Module
