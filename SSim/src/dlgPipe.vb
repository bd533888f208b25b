''' <summary>
''' Edits the connecting pipes of a pipe group in place: one row per pipe of its "liquid" and "gas"
''' assemblies. Only OK writes the rows back.
''' </summary>
Public Class dlgPipe
    Private Conn As CXNode
    Private IsKo As Boolean = System.Threading.Thread.CurrentThread.CurrentUICulture.ToString() = "ko"

    ''' <summary>R410a held per metre (kg/m) by each pipe size: liquid line, gas line.</summary>
    Private Shared Ratios As New Dictionary(Of String, Single()) From {
        {"1/4""", {0.022, 0.0005}}, {"3/8""", {0.06, 0.0015}}, {"1/2""", {0.12, 0.0029}},
        {"5/8""", {0.18, 0.0048}}, {"3/4""", {0.27, 0.0069}}, {"7/8""", {0.35, 0.0096}},
        {"1""", {0.52, 0.0129}}, {"1-1/8""", {0.68, 0.0164}}}

    Public Sub New(ByVal conn As CXNode)
        InitializeComponent()
        Me.Conn = conn

        For Each size As String In Ratios.Keys
            colDia.Items.Add(size)
        Next
        For Each line As String In {"liquid", "gas"}
            If conn(line) Is Nothing Then Continue For
            For Each p As CXPipe In conn(line).Pipes
                If Not colDia.Items.Contains(p.Name) Then colDia.Items.Add(p.Name)
                grdPipe.Rows.Add(line, p.Name, p.length.ToString(), p.refratio.ToString())
            Next
        Next
        ' Added after the rows so that the stored ratios are kept.
        AddHandler grdPipe.CellValueChanged, AddressOf grdPipe_CellValueChanged

        If IsKo Then
            Me.Text = "배관 정보"
            colLine.HeaderText = "배관"
            colDia.HeaderText = "관경"
            colLen.HeaderText = "길이 (m)"
            btnCancel.Text = "취소"
        End If
    End Sub

    ''' <summary>
    ''' Commits a combo box choice at once, so the ratio follows without leaving the cell.
    ''' </summary>
    Private Sub grdPipe_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grdPipe.CurrentCellDirtyStateChanged
        If TypeOf grdPipe.CurrentCell Is DataGridViewComboBoxCell Then grdPipe.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' A new line or size fills in that size's charge per metre.
    ''' </summary>
    Private Sub grdPipe_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 OrElse e.ColumnIndex > colDia.Index Then Exit Sub
        Dim row As DataGridViewRow = grdPipe.Rows(e.RowIndex)
        Dim r As Single() = Nothing
        If Ratios.TryGetValue(CStr(row.Cells(colDia.Index).Value) & "", r) Then
            row.Cells(colRatio.Index).Value = r(If(CStr(row.Cells(colLine.Index).Value) = "gas", 1, 0)).ToString()
        End If
    End Sub

    ''' <summary>
    ''' A row with no line is a liquid pipe. The result view shows at most seven pipes.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        grdPipe.EndEdit()
        Dim rows As New List(Of DataGridViewRow)
        For Each row As DataGridViewRow In grdPipe.Rows
            If Not row.IsNewRow Then rows.Add(row)
        Next
        If rows.Count > 7 Then
            MsgBox(If(IsKo, "배관은 7개까지 입력할 수 있습니다.", "At most seven pipes can be entered."), MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        For Each line As String In {"liquid", "gas"}
            If Conn(line) Is Nothing Then Conn.Nodes.Add(New CXNode(line, enmItemType.TypePipeAssy))
            Conn(line).Pipes.Clear()
        Next
        For Each row As DataGridViewRow In rows
            Dim p As New CXPipe
            p.Name = CStr(row.Cells(colDia.Index).Value) & ""
            p.length = Val(row.Cells(colLen.Index).Value)
            p.refratio = Val(row.Cells(colRatio.Index).Value)
            Conn(If(CStr(row.Cells(colLine.Index).Value) = "gas", "gas", "liquid")).Pipes.Add(p)
        Next

        DialogResult = DialogResult.OK
    End Sub
End Class
