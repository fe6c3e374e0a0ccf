Namespace Global.GalvaVik.Designer.AttributeEditor

    ''' <summary>
    ''' Edits the HTML attributes of one or more table, row or cell tags as name/value pairs.
    ''' LoadAttributes may be called once per tag: a name whose value differs between the tags, or
    ''' that some lack, shows an empty value. UpdateAttributes then applies only what the user
    ''' changed to each tag's attributes, so values nobody touched stay as each tag had them.
    ''' </summary>
    Public Class HTMLAttributeDialog
        Inherits Form

        Private Const NameColumn As Integer = 0
        Private Const ValueColumn As Integer = 1

        Private _grid As GalvaVik.Designer.CustomDataGrid.Grid
        Private _referenceURL As String = ""
        Private _helpURL As String = ""
        ' Name -> value shown when loaded (Nothing: the loaded tags disagree), and how many tags had it.
        Private ReadOnly _loadedValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _loadedCounts As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Private _loadCount As Integer

        Private WithEvents dgvAttributes As DataGridView
        Private WithEvents btnRemove As Button
        Private WithEvents lnkReference As LinkLabel
        Private WithEvents lnkHelp As LinkLabel
        Private ReadOnly _tips As New ToolTip()

        Public Sub New()
            Size = New Size(420, 340)
            MinimumSize = New Size(320, 240)
            StartPosition = FormStartPosition.CenterParent
            ShowInTaskbar = False
            MinimizeBox = False
            MaximizeBox = False

            dgvAttributes = New DataGridView()
            dgvAttributes.Location = New Point(8, 8)
            dgvAttributes.Size = New Size(396, 230)
            dgvAttributes.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            dgvAttributes.AllowUserToResizeRows = False
            dgvAttributes.RowHeadersVisible = False
            dgvAttributes.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            dgvAttributes.Columns.Add("Name", "Name")
            dgvAttributes.Columns.Add("Value", "Value")

            btnRemove = New Button()
            btnRemove.Text = "Remove"
            btnRemove.Location = New Point(8, 246)
            btnRemove.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left

            lnkReference = New LinkLabel()
            lnkReference.Text = "HTML reference"
            lnkReference.AutoSize = True
            lnkReference.Location = New Point(100, 250)
            lnkReference.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left

            lnkHelp = New LinkLabel()
            lnkHelp.Text = "Help"
            lnkHelp.AutoSize = True
            lnkHelp.Location = New Point(210, 250)
            lnkHelp.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left

            Dim btnOK As New Button()
            btnOK.Text = "OK"
            btnOK.DialogResult = DialogResult.OK
            btnOK.Location = New Point(248, 276)
            btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Dim btnCancel As New Button()
            btnCancel.Text = "Cancel"
            btnCancel.DialogResult = DialogResult.Cancel
            btnCancel.Location = New Point(329, 276)
            btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            AcceptButton = btnOK
            CancelButton = btnCancel

            Controls.AddRange(New Control() {dgvAttributes, btnRemove, lnkReference, lnkHelp, btnOK, btnCancel})
        End Sub

        ''' <summary>The grid whose attributes are edited; the dialog opens over its window.</summary>
        Public Property Grid() As GalvaVik.Designer.CustomDataGrid.Grid
            Get
                Return _grid
            End Get
            Set(ByVal value As GalvaVik.Designer.CustomDataGrid.Grid)
                _grid = value
            End Set
        End Property

        ''' <summary>Page describing the tag's attributes, opened by the "HTML reference" link, which shows it as its tip.</summary>
        Public Property ReferenceURL() As String
            Get
                Return _referenceURL
            End Get
            Set(ByVal value As String)
                _referenceURL = value
                _tips.SetToolTip(lnkReference, value)
            End Set
        End Property

        ''' <summary>Help page opened by the "Help" link, which shows it as its tip.</summary>
        Public Property HelpURL() As String
            Get
                Return _helpURL
            End Get
            Set(ByVal value As String)
                _helpURL = value
                _tips.SetToolTip(lnkHelp, value)
            End Set
        End Property

        ''' <summary>Empties the dialog for a new set of tags.</summary>
        Public Sub Reset()
            dgvAttributes.Rows.Clear()
            _loadedValues.Clear()
            _loadedCounts.Clear()
            _loadCount = 0
        End Sub

        ''' <summary>
        ''' Adds one tag's attributes to those shown. The second argument is True for cells and
        ''' tables and False for rows; the list is the same for all three.
        ''' </summary>
        Public Sub LoadAttributes(ByVal attributes() As AttributeType, ByVal isCellOrTable As Boolean)
            _loadCount += 1
            If attributes IsNot Nothing Then
                For Each attr As AttributeType In attributes
                    If attr Is Nothing OrElse String.IsNullOrEmpty(attr.Name) OrElse _loadedCounts.ContainsKey(attr.Name) AndAlso _loadedCounts(attr.Name) = _loadCount Then Continue For
                    If Not _loadedValues.ContainsKey(attr.Name) Then
                        _loadedValues(attr.Name) = If(_loadCount = 1, If(attr.AttributeValue, ""), Nothing)
                        _loadedCounts(attr.Name) = 0
                    ElseIf _loadedValues(attr.Name) <> If(attr.AttributeValue, "") Then
                        _loadedValues(attr.Name) = Nothing
                    End If
                    _loadedCounts(attr.Name) += 1
                Next
            End If
            ' A name an earlier tag had and this one lacks is no longer common to all.
            For Each name As String In New List(Of String)(_loadedCounts.Keys)
                If _loadedCounts(name) < _loadCount Then _loadedValues(name) = Nothing
            Next
            ShowLoaded()
        End Sub

        Private Sub ShowLoaded()
            dgvAttributes.Rows.Clear()
            For Each name As String In _loadedValues.Keys
                dgvAttributes.Rows.Add(name, _loadedValues(name))
            Next
        End Sub

        Public Shadows Function ShowDialog() As DialogResult
            If _grid IsNot Nothing AndAlso _grid.FindForm() IsNot Nothing Then
                Return MyBase.ShowDialog(_grid.FindForm())
            End If
            Return MyBase.ShowDialog()
        End Function

        ''' <summary>
        ''' A copy of the given attributes with the user's edits applied: names removed or renamed
        ''' in the list are dropped, and every new name or changed value is set. Rows without a
        ''' name are ignored.
        ''' </summary>
        Public Function UpdateAttributes(ByVal attributes() As AttributeType) As AttributeType()
            Dim result() As AttributeType = AttributeType.Clone(attributes)
            If result Is Nothing Then result = New AttributeType() {}
            Dim edited As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataGridViewRow In dgvAttributes.Rows
                If row.IsNewRow Then Continue For
                Dim name As String = CellText(row, NameColumn).Trim()
                If name <> "" AndAlso Not edited.ContainsKey(name) Then edited.Add(name, CellText(row, ValueColumn))
            Next
            For Each name As String In _loadedValues.Keys
                If Not edited.ContainsKey(name) Then AttributeType.RemoveAttribute(result, name)
            Next
            For Each name As String In edited.Keys
                If Not _loadedValues.ContainsKey(name) OrElse edited(name) <> If(_loadedValues(name), "") Then
                    AttributeType.AddOrUpdateAttribute(result, name, edited(name))
                End If
            Next
            Return result
        End Function

        Private Function CellText(ByVal row As DataGridViewRow, ByVal column As Integer) As String
            If row.Cells(column).Value Is Nothing Then Return ""
            Return row.Cells(column).Value.ToString()
        End Function

        Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
            Dim row As DataGridViewRow = dgvAttributes.CurrentRow
            If row IsNot Nothing AndAlso Not row.IsNewRow Then dgvAttributes.Rows.Remove(row)
        End Sub

        Private Sub lnkReference_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkReference.LinkClicked
            If _referenceURL <> "" Then Process.Start(_referenceURL)
        End Sub

        Private Sub lnkHelp_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkHelp.LinkClicked
            If _helpURL <> "" Then Process.Start(_helpURL)
        End Sub

    End Class

End Namespace
