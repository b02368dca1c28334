''' <summary>
''' Starts the debug editor for the Visual Studio version given as the first argument, "7.1" when
''' there is none.
''' </summary>
Module Program
    Private mForm As Form
    Private mEditor As MsDatEditor
    Private mVersion As String = "7.1"
    Private mLoaded As Boolean

    Sub Main(ByVal args As String())
        If args.Length > 0 Then mVersion = args(0)
        mForm = New Form
        mEditor = New MsDatEditor
        mEditor.Dock = DockStyle.Fill
        mForm.Controls.Add(mEditor)
        AddHandler mForm.Load, AddressOf Form_Load
        AddHandler mForm.FormClosed, AddressOf Form_FormClosed
        Application.Run(mForm)
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs)
        Try
            mEditor.RefreshUI(mVersion)
            mLoaded = True
        Catch ex As ApplicationException
            MessageBox.Show(mForm, ex.Message, "Debug editor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        ' Keeps the Assemblies list for the next start.
        If mLoaded Then mEditor.SaveSettings()
    End Sub
End Module
