Namespace UI.Controls

    ''' <summary>
    ''' Two lists: the items available and those assigned, with buttons to move the selected items
    ''' between them. Items are objects shown by DataTextField and kept by DataValueField.
    ''' </summary>
    Public Class DualListControl
        Inherits CompositeControl

        Private _Available As ListBox
        Private _Assigned As ListBox
        ''' <summary>
        ''' WithEvents lets the Handles clauses below attach the click handlers as soon as
        ''' CreateChildControls assigns the buttons.
        ''' </summary>
        Private WithEvents _Add As Button
        Private WithEvents _Remove As Button

        ''' <summary>
        ''' Defaults to "Title" while unset; view state keeps the value across postbacks.
        ''' </summary>
        Public Property DataTextField() As String
            Get
                Return If(CStr(ViewState("DataTextField")), "Title")
            End Get
            Set(ByVal value As String)
                ViewState("DataTextField") = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to "AccessKey"; this value is what SetAssigned and SetAvailable match on, so it
        ''' should tell items apart.
        ''' </summary>
        Public Property DataValueField() As String
            Get
                Return If(CStr(ViewState("DataValueField")), "AccessKey")
            End Get
            Set(ByVal value As String)
                ViewState("DataValueField") = value
            End Set
        End Property

        ''' <summary>The assigned items, as ListItem.</summary>
        Public ReadOnly Property Assigned() As ArrayList
            Get
                EnsureChildControls()
                ' The items are returned in a new ArrayList, so adding to or removing from the
                ' result does not change the list box.
                Return New ArrayList(_Assigned.Items)
            End Get
        End Property

        Protected Overrides Sub CreateChildControls()
            ' Multiple selection lets one click move several items at once.
            _Available = New ListBox With {.ID = "lstAvailable", .SelectionMode = ListSelectionMode.Multiple, .Rows = 8}
            _Assigned = New ListBox With {.ID = "lstAssigned", .SelectionMode = ListSelectionMode.Multiple, .Rows = 8}
            _Add = New Button With {.ID = "cmdAdd", .Text = ">"}
            _Remove = New Button With {.ID = "cmdRemove", .Text = "<"}
            ' The order added is the render order: available list, add button, remove button,
            ' assigned list.
            Controls.Add(_Available)
            Controls.Add(_Add)
            Controls.Add(_Remove)
            Controls.Add(_Assigned)
        End Sub

        Private Function ToItems(ByVal objects As ArrayList) As List(Of ListItem)
            Dim result As New List(Of ListItem)
            For Each obj As Object In objects
                ' DataBinder.Eval reads the property named by DataTextField or DataValueField from
                ' each object; a name the objects lack makes it throw.
                result.Add(New ListItem(CStr(DataBinder.Eval(obj, DataTextField)), CStr(DataBinder.Eval(obj, DataValueField))))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Replaces the assigned items and takes their values out of the available list, so the two
        ''' calls work in either order. For example, with A, B and C available, assigning B leaves A
        ''' and C available.
        ''' </summary>
        Public Sub SetAssigned(ByVal objects As ArrayList)
            EnsureChildControls()
            _Assigned.Items.Clear()
            For Each item As ListItem In ToItems(objects)
                _Assigned.Items.Add(item)
                Dim available As ListItem = _Available.Items.FindByValue(item.Value)
                If available IsNot Nothing Then
                    _Available.Items.Remove(available)
                End If
            Next
        End Sub

        ''' <summary>The available items, less those already assigned.</summary>
        Public Sub SetAvailable(ByVal objects As ArrayList)
            EnsureChildControls()
            _Available.Items.Clear()
            For Each item As ListItem In ToItems(objects)
                ' Skips values already assigned, so SetAssigned followed by SetAvailable never
                ' shows an item in both lists.
                If _Assigned.Items.FindByValue(item.Value) Is Nothing Then
                    _Available.Items.Add(item)
                End If
            Next
        End Sub

        Private Shared Sub Move(ByVal source As ListBox, ByVal target As ListBox)
            ' Walks a copy of the items because the loop removes items from source.Items. The
            ' selection is cleared so a moved item does not arrive selected, and each moved item
            ' is added at the end of the target.
            For Each item As ListItem In New ArrayList(source.Items)
                If item.Selected Then
                    item.Selected = False
                    source.Items.Remove(item)
                    target.Items.Add(item)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Moves the items selected in the available list to the assigned list; the remove button
        ''' does the reverse.
        ''' </summary>
        Private Sub _Add_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Add.Click
            Move(_Available, _Assigned)
        End Sub

        Private Sub _Remove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Remove.Click
            Move(_Assigned, _Available)
        End Sub

    End Class

End Namespace
