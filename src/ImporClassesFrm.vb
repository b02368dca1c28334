' A dialog that loads the given assembly files and lists every type they define in a checked list
' box. The user can check, uncheck or invert the list. Clicking import turns the checked types
' into text, one "<FullName>=" line per type, with optional "; namespace" header lines. It then
' closes with OK, and the caller reads the text from Generated.
Imports System.Text
Imports System.Reflection

Public Class ImporClassesFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stays Nothing until import is clicked, so Generated is only meaningful after an OK result.
    ''' </summary>
    Private mGenerated As String

    ''' <summary>
    ''' Builds the form with an empty list, since no assemblies are loaded.
    ''' </summary>
    Protected Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal assemblyPaths As String())
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        FillList(assemblyPaths)
    End Sub

    ''' <summary>
    ''' The list items are the Type objects themselves, not strings, which is what lets Generate
    ''' read each checked item as a Type.
    ''' </summary>
    Private Sub FillList(ByVal assemblyPaths As String())
        With classesLst
            ' Suppresses repainting while possibly thousands of types are added.
            .BeginUpdate()
            Try
                Dim lClass As Type
                Dim lIndex As Integer

                Dim lTypes() As Type
                For Each lFile As String In assemblyPaths
                    ' A path that fails to load, or a GetTypes failure, throws out of the
                    ' constructor; Finally still ends the update. LoadFrom also finds the
                    ' assemblies that lie beside the file.
                    Dim lAssembly As Assembly = Assembly.LoadFrom( _
                            lFile)
                    lTypes = lAssembly.GetTypes
                    For lIndex = 0 To lTypes.Length - 1
                        lClass = lTypes(lIndex)
                        .Items.Add(lClass)
                    Next
                Next
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub 'FillList

    Private Function Generate() As String
        Dim lLastNS As String = String.Empty
        Dim lBuilder As New StringBuilder

        Dim aClass As Type
        ' Checked items come in list order, which is load order and not sorted. Only the previous
        ' namespace is remembered, so one namespace may get several headers if its types are not
        ' adjacent.
        For Each aClass In classesLst.CheckedItems
            Dim lTypeName As String = aClass.FullName
            Dim lParts As String() = lTypeName.Split(New Char() {"."c})
            ' For "A.B.C" the parts are A, B, C, and the first two are joined into "A.B". A type
            ' with no namespace gives an empty string, which matches the initial lLastNS, so no
            ' header is written if it comes first.
            Dim lNS As String = String.Join(".", lParts, 0, _
                lParts.Length - 1)
            If nsSeparatedChk.Checked AndAlso lNS <> lLastNS Then
                'We add a semicolon at the begginging of each comment
                ' to make evident a section by namespace
                lLastNS = lNS
                lBuilder.Append("; " & lNS & Environment.NewLine)
            End If
            ' Every checked type gets this line whether or not a header was written.
            lBuilder.Append("<" & aClass.FullName & ">=" & Environment.NewLine)
        Next

        Return lBuilder.ToString
    End Function 'Generate

    Private Sub importCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles importCmd.Click
        mGenerated = Generate()
        ' Setting DialogResult closes a modally shown form with OK.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub selectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles selectAll.Click
        With classesLst
            .BeginUpdate()
            Try
                Dim lIndex As Integer
                For lIndex = 0 To .Items.Count - 1
                    .SetItemChecked(lIndex, True)
                Next
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    Private Sub unselectAllCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles unselectAllCmd.Click
        With classesLst
            .BeginUpdate()
            Try
                Dim lIndex As Integer
                For lIndex = 0 To .Items.Count - 1
                    .SetItemChecked(lIndex, False)
                Next
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    Private Sub invertSelectionCmd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles invertSelectionCmd.Click
        With classesLst
            .BeginUpdate()
            Try
                Dim lIndex As Integer
                For lIndex = 0 To .Items.Count - 1
                    ' Reads each item's own state, so mixed selections flip item by item.
                    .SetItemChecked(lIndex, Not .GetItemChecked(lIndex))
                Next
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

#Region " Lectors "

    Public ReadOnly Property Generated() As String
        Get
            Return mGenerated
        End Get
    End Property

#End Region

End Class
