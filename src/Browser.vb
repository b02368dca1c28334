' A popup list for picking a type or a member (property, field or method) whose name starts with
' the typed text. It is filled through one of the FillList overloads, steered with MoveSelection
' and the Select methods, and read through Selection, SelectedString and Selected. mSelection
' follows the list's selected item. mSelected tracks whether a row is selected or has been
' clicked. The form closes itself on a left mouse-up in the list, or when it loses activation
' after the first time, unless the list was clicked.
Imports System.Reflection

Public Class Browser

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private mSelection As Object = Nothing
    Private mSelected As Boolean = False
    ''' <summary>
    ''' The first Deactivate is ignored; every later one closes the form unless mIsClicked has been
    ''' set.
    ''' </summary>
    Private mFirstDeactivate As Boolean = True
    ''' <summary>
    ''' This is set by a list click, and from then on deactivation no longer closes the form.
    ''' </summary>
    Private mIsClicked As Boolean = False
    Private mActivated As Boolean = False
    Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)

        If Not mFirstDeactivate Then
            If Not mIsClicked Then
                Me.Close()
            End If
        Else
            mFirstDeactivate = False
        End If
    End Sub

    ''' <summary>
    ''' This casts the current item, so it fits lists filled through the TypeEx overload of
    ''' FillList.
    ''' </summary>
    ReadOnly Property Selection() As TypeEx
        Get
            Return CType(mSelection, TypeEx)
        End Get
    End Property

    ''' <summary>
    ''' Returns Name for property, method and field items; for any other item, including Nothing, no
    ''' branch runs and the String default of Nothing is returned.
    ''' </summary>
    ReadOnly Property SelectedString() As String
        Get
            If TypeOf mSelection Is PropertyInfo Then
                Return CType(mSelection, PropertyInfo).Name
            ElseIf TypeOf mSelection Is MethodInfo Then
                Return CType(mSelection, MethodInfo).Name
            ElseIf TypeOf mSelection Is FieldInfo Then
                Return CType(mSelection, FieldInfo).Name
            End If
        End Get
    End Property

    Property Selected() As Boolean
        Get
            Return mSelected
        End Get
        Set(ByVal Value As Boolean)
            mSelected = Value
        End Set
    End Property

    Private Sub listBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles listBox.Click
        mIsClicked = True
        mSelected = True
    End Sub

    Private Sub listBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles listBox.SelectedValueChanged
        mSelection = listBox.SelectedItem
    End Sub

    Sub MoveSelection(ByVal keyCode As Keys)

        ' Other keys are ignored. Down from no selection (-1) goes to row 0 when the list has
        ' items. Page moves go exactly 10 rows or not at all: with 25 items at index 12, PageDown
        ' goes to 22, but at index 20 it does nothing, since 20 is not less than 15.
        Select Case keyCode
            Case Keys.Up
                If listBox.SelectedIndex > 0 Then listBox.SelectedIndex -= 1
            Case Keys.Down
                If listBox.SelectedIndex < listBox.Items.Count - 1 Then listBox.SelectedIndex += 1
            Case Keys.PageDown
                If listBox.SelectedIndex < listBox.Items.Count - 10 Then listBox.SelectedIndex += 10
            Case Keys.PageUp
                If listBox.SelectedIndex >= 10 Then listBox.SelectedIndex -= 10

        End Select

    End Sub

    Public Sub FillList(ByVal text As String, ByVal types() As TypeEx)
        listBox.BeginUpdate()
        Try
            listBox.Items.Clear()
            listBox.Items.AddRange(types)

            ' FindString gives the first item whose text starts with text, ignoring case, or -1,
            ' and setting -1 clears the selection.
            Dim index As Integer = listBox.FindString(text)
            listBox.SelectedIndex = index
        Finally
            listBox.EndUpdate()
        End Try
    End Sub

    Public Sub FillList(ByVal text As String, ByVal pis() As PropertyInfo)
        listBox.BeginUpdate()
        Try
            ' Only the part after the last dot is matched; for "obj.Na" the prefix is "Na", and
            ' text without a dot is used whole. The list was just cleared, so i is also the row
            ' index. An empty prefix matches the first property.
            Dim tokens() As String = text.Split(New Char() {"."c})
            Dim i As Integer
            listBox.Items.Clear()
            listBox.Items.AddRange(pis)
            For i = 0 To pis.Length - 1

                If pis(i).Name.IndexOf(tokens(tokens.Length - 1)) = 0 Then
                    listBox.SelectedIndex = i
                    Exit For
                End If
            Next
        Finally
            listBox.EndUpdate()
        End Try
    End Sub

    Public Sub FillList(ByVal text As String, ByVal fis() As FieldInfo)
        listBox.BeginUpdate()
        Try
            Dim tokens() As String = text.Split(New Char() {"."c})
            Dim i As Integer
            ' The list is not cleared, so fields are appended after any items already there. An
            ' existing selection is kept, and a match is selected by reference, not by its index
            ' in fis.
            listBox.Items.AddRange(fis)

            If listBox.SelectedIndex < 0 Then
                For i = 0 To fis.Length - 1
                    If fis(i).Name.IndexOf(tokens(tokens.Length - 1)) = 0 Then
                        listBox.SelectedItem = fis(i)
                        Exit For
                    End If
                Next
            End If

        Finally
            listBox.EndUpdate()
        End Try
    End Sub

    Public Sub FillList(ByVal text As String, ByVal mis() As MethodInfo)
        listBox.BeginUpdate()
        Try
            ' Like the field overload, this appends without clearing. Unlike the property and
            ' field overloads, the whole text, dots included, is the prefix, so "a.B" matches only
            ' names starting with "a.B".
            listBox.Items.AddRange(mis)

            If listBox.SelectedIndex < 0 Then
                Dim i As Integer
                For i = 0 To mis.Length - 1
                    If mis(i).Name.IndexOf(text) = 0 Then
                        listBox.SelectedItem = mis(i)
                        Exit For
                    End If
                Next
            End If
        Finally
            listBox.EndUpdate()
        End Try
    End Sub

    Private Sub listBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles listBox.SelectedIndexChanged
        ' A click also sets mSelected, but each selection change resets it to whether a row is
        ' selected.
        mSelected = listBox.SelectedIndex >= 0
    End Sub

    Private Sub listBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles listBox.KeyDown
    End Sub

    Private Sub listBox_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles listBox.MouseUp
        If e.Button = MouseButtons.Left Then
            Me.Close()
        End If
    End Sub

    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        mActivated = True
    End Sub

    ReadOnly Property IsActivated() As Boolean
        Get
            Return Me.mActivated
        End Get
    End Property

    Public Sub SelectClass(ByVal text As String)
        ' Unlike the TypeEx FillList overload, a missing match keeps the current selection.
        Dim index As Integer = listBox.FindString(text)
        If index >= 0 Then listBox.SelectedIndex = index
    End Sub

    Public Sub SelectProperty(ByVal text As String)
        Dim mi As MemberInfo
        ' Each item is read as a MemberInfo. The first one whose Name starts with text, matched
        ' case-sensitively, is selected; if none match, nothing changes.
        For Each mi In listBox.Items
            If mi.Name.IndexOf(text) = 0 Then
                listBox.SelectedItem = mi
                Exit For
            End If
        Next
    End Sub
End Class
